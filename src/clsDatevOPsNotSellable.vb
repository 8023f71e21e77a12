''' <summary>
''' Checks the session's not-sellable OP rows. Validate clears earlier row errors, then sets message
''' 769 on each row whose HasError column is True, and reports 769, or -1 when none are flagged.
''' DatevOPsNotSellableView returns a fresh unfiltered view of current rows.
''' </summary>
Friend Class clsDatevOPsNotSellable

#Region "Members"

    Private _Datev As clsDatev = Nothing
    Private _Session As clsSELVEVELSession = Nothing

#End Region

#Region "Constructor"

    Friend Sub New(ByVal Datev As clsDatev)
        Me._Datev = Datev
        Me._Session = Me._Datev.Parent
    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property DatevOPsNotSellableView As DataView
        Get
            Return New DataView(Me._Session.DataSet.tabNotSellableDatevOPs, "", "", DataViewRowState.CurrentRows)
        End Get
    End Property

    Friend ReadOnly Property Parent As clsDatev
        Get
            Return Me._Datev
        End Get
    End Property

#End Region

#Region "Methods"

    Friend Function Validate() As clsSELVEVELBase.ValidateResult
        Dim Result As New clsSELVEVELBase.ValidateResult
        Result.MessageID = -1
        Result.MsgParams = {}
        Result.InvalidFieldName = ""
        Result.LogicObject = Me
        Dim MsgText As String = Me._Session.Parent.Messenger.Message(769).Text
        ' Each row is also accepted, so the table holds no pending changes before the filtered
        ' view is built.
        For Each dr As DataRow In Me._Session.DataSet.tabNotSellableDatevOPs.Rows
            dr.ClearErrors()
            dr.AcceptChanges()
        Next
        Using MyView As New DataView(Me._Session.DataSet.tabNotSellableDatevOPs, "HasError=True", "", DataViewRowState.CurrentRows)
            For Each drv As DataRowView In MyView
                Dim DR As DataRow = drv.Row
                DR.RowError = MsgText
                Result.MessageID = 769
                DR.AcceptChanges()
            Next
        End Using

        Return Result
    End Function

#End Region

End Class
