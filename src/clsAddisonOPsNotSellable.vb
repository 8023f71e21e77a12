''' <summary>
''' Wraps the session's table of open items marked not sellable: it hands out a fresh view of the
''' table's current rows and validates it by first wiping every row's error text and pending
''' changes, then stamping message 769 onto each row whose HasError column is true, so the result
''' keeps MessageID -1 when no row is flagged.
''' </summary>
Friend Class clsAddisonOPsNotSellable

    Private _Addison As clsAddison = Nothing
    Private _Session As clsSELVEVELSession = Nothing

    Friend Sub New(ByVal Addison As clsAddison)
        _Addison = Addison
        _Session = Addison.Parent
    End Sub

    Friend ReadOnly Property Parent As clsAddison
        Get
            Return _Addison
        End Get
    End Property

    Friend ReadOnly Property AddisonOPsNotSellableView As DataView
        Get
            Return New DataView(_Addison.Parent.DataSet.tabNotSellableAddisonOps, "", "", DataViewRowState.CurrentRows)
        End Get
    End Property

    'Validiert die als nicht verkaufbar markierten Debitoren
    Friend Function Validate() As clsSELVEVELBase.ValidateResult

        Dim msg As String = _Session.Parent.Messenger.Message(769).Text
        Dim result As clsSELVEVELBase.ValidateResult = Nothing

        result.MessageID = -1
        result.MsgParams = {}
        result.InvalidFieldName = ""
        result.LogicObject = Me

        ' Clearing every row first means error text from an earlier run doesn't stay on rows whose
        ' HasError has since turned false; AcceptChanges leaves each row unchanged.
        For Each r As DataRow In _Session.DataSet.tabNotSellableAddisonOps.Rows
            r.ClearErrors()
            r.AcceptChanges()
        Next

        ' Every open-item row with HasError=True gets the same message text. One such row is
        ' enough to set MessageID 769 for the whole result.
        Using fehlerView As New DataView(_Session.DataSet.tabNotSellableAddisonOps, "HasError=True", "", DataViewRowState.CurrentRows)

            For Each rv As DataRowView In fehlerView
                With rv.Row
                    .RowError = msg
                    result.MessageID = 769
                    .AcceptChanges()
                End With
            Next

        End Using

        Return result

    End Function

End Class
