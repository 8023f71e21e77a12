Partial Friend Class clsSELVEVELSession

    ''' <summary>
    ''' Werte von GetDataStatusResult.Status, die dlgDataStatus unterscheidet: 0 ok, 2 fehlerhaft,
    ''' 3 keine Daten. Status 1 (ok mit Debitoren) hat kein eigenes Symbol.
    ''' </summary>
    Friend Enum DataStatus
        OK = 0
        ErrorsNotTransferable = 2
        Warning = 3
    End Enum

    ''' <summary>
    ''' Factoringart für die Prüfung des Verrechnungskontos beim OP-Ausgleich. Echtes Factoring ist
    ''' die SELVEVEL-Factoringart 1, die einzige mit OP-Ausgleich.
    ''' </summary>
    Friend Enum FactoringTypes
        ikFTEchtesFactoring = 1
    End Enum

End Class
