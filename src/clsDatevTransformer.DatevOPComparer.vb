Partial Class clsDatevTransformer

    ''' <summary>
    ''' Orders booking rows ascending by RgDate, then VorlaufYear, VorlaufMonth, VorlaufRunningNo
    ''' and BSNr. Each key is consulted only when all earlier keys are equal. Rows equal in all five
    ''' compare as 0, and List.Sort does not keep their original order.
    ''' </summary>
    Private Class DatevOPComparer
        Implements IComparer(Of dtsSELVEVELSession.tabDatevOPRow)

        Friend Sub New()
        End Sub

        Friend Function Compare(ByVal x As dtsSELVEVELSession.tabDatevOPRow, ByVal y As dtsSELVEVELSession.tabDatevOPRow) As Integer Implements IComparer(Of dtsSELVEVELSession.tabDatevOPRow).Compare
            Dim CompareResult As Integer = 0

            ' Sortierungsfolge: Rechnungsdatum, Vorlaufkennzeichen

            If x.RgDate > y.RgDate Then CompareResult = 1
            If x.RgDate < y.RgDate Then CompareResult = -1

            ' Wenn schon nach Rechnungsdatum komplett sortiert
            ' ist, macht keine weitere Sortierungsdurchführung
            ' mehr Sinn.

            If CompareResult = 0 Then
                ' Wenn das Rechnungsdatum übereinstimmt, Jahr checken
                If x.VorlaufYear > y.VorlaufYear Then CompareResult = 1
                If x.VorlaufYear < y.VorlaufYear Then CompareResult = -1
            End If

            If CompareResult = 0 Then
                ' Wenn das Jahrfeld übereinstimmt, Monat checken
                If x.VorlaufMonth > y.VorlaufMonth Then CompareResult = 1
                If x.VorlaufMonth < y.VorlaufMonth Then CompareResult = -1
            End If

            If CompareResult = 0 Then
                ' Wenn der Monat übereinstimmt, laufende Nummer checken
                If x.VorlaufRunningNo > y.VorlaufRunningNo Then CompareResult = 1
                If x.VorlaufRunningNo < y.VorlaufRunningNo Then CompareResult = -1
            End If

            If CompareResult = 0 Then
                ' Wenn die laufende Nummer übereinstimmt, Buchungssatz-Nr. checken
                If x.BSNr > y.BSNr Then CompareResult = 1
                If x.BSNr < y.BSNr Then CompareResult = -1
            End If

            Return CompareResult
        End Function

    End Class

End Class
