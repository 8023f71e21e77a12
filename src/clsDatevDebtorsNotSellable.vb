''' <summary>
''' Manages the session table tabNotSellableDatevDebtors and its related rows in
''' tabNotSellableDatevOPs. Validate stamps rows flagged in their HasError column with message 768,
''' and HasUnworkedNotSellableDebtors reports whether any flagged row remains. The move methods copy
''' a debtor into tabKnockAccounts, then delete the debtor and its OP rows. They accept changes
''' after each step, so the tables never keep pending edits or rows in the Deleted state.
''' </summary>
Friend Class clsDatevDebtorsNotSellable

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

    Friend ReadOnly Property Parent As clsDatev
        Get
            Return Me._Datev
        End Get
    End Property

    Friend ReadOnly Property DatevDebtorsNotSellableView As System.Data.DataView
        Get
            ' A new view per call, sorted by KtoNr.
            Return New System.Data.DataView(Me._Session.DataSet.tabNotSellableDatevDebtors, "", "KtoNr", DataViewRowState.CurrentRows)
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

        Dim MsgText As String = Me._Session.Parent.Messenger.Message(768).Text
        ' Pending changes are accepted and every row's errors are cleared first, so marks from an
        ' earlier run do not survive. The HasError column filter then picks the rows to stamp, and
        ' MessageID stays -1 when none match.
        Me._Session.DataSet.tabNotSellableDatevDebtors.AcceptChanges()
        For Each dr As DataRow In Me._Session.DataSet.tabNotSellableDatevDebtors.Rows
            dr.ClearErrors()
            dr.AcceptChanges()
        Next
        Using MyView As New DataView(Me._Session.DataSet.tabNotSellableDatevDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
            For Each drv As DataRowView In MyView
                Dim dr As DataRow = drv.Row
                dr.RowError = MsgText
                dr.AcceptChanges()
                Result.MessageID = 768
            Next
        End Using


        Return Result
    End Function

    Friend Function MoveNotSellAbleDatevDebtorsToKnockOutList() As Integer
        Dim ReturnValue As Integer = 0
        Using MyView As New DataView(Me._Session.DataSet.tabNotSellableDatevDebtors, "", "KtoNr", DataViewRowState.CurrentRows)
            ' The returned number is the row count taken before any debtor is moved.
            ReturnValue = MyView.Count
            For Each drv As DataRowView In MyView
                Dim dr As dtsSELVEVELSession.tabNotSellableDatevDebtorsRow = drv.Row
                Me.MoveNotSellAbleDatevDebtorToKnockOutList(dr.ID)
            Next
        End Using
        Return ReturnValue
    End Function

    Friend Sub MoveNotSellAbleDatevDebtorToKnockOutList(ByVal DatevDebtorID As Integer)
        ' An unknown ID leaves every table unchanged.
        Dim dr As dtsSELVEVELSession.tabNotSellableDatevDebtorsRow = Me._Session.DataSet.tabNotSellableDatevDebtors.FindByID(DatevDebtorID)
        If dr IsNot Nothing Then

            ' A knock account is added with KtoNr and Name when none has that number. An existing
            ' one only receives Name as its Description when that is blank. The view tracks the
            ' table, so the second test also sees a row just added.
            Using mvKnockAccounts As New DataView(Me._Session.DataSet.tabKnockAccounts, "KnockAccountNo=" & dr.KtoNr.ToString.Trim, "", DataViewRowState.CurrentRows)
                If mvKnockAccounts.Count = 0 Then
                    Me._Session.DataSet.tabKnockAccounts.AddtabKnockAccountsRow(dr.KtoNr, dr.Name)
                End If
                If mvKnockAccounts.Count > 0 Then
                    Dim drVwKnockAccount As dtsSELVEVELSession.tabKnockAccountsRow = mvKnockAccounts.Item(0).Row
                    If drVwKnockAccount.Description.Trim.Length = 0 Then
                        drVwKnockAccount.Description = dr.Name
                    End If
                End If
                Me._Session.DataSet.tabKnockAccounts.AcceptChanges()
            End Using
            ' OP rows go first, because dr.KtoNr can no longer be read once dr is deleted and
            ' accepted.
            Using MyView As New DataView(Me._Session.DataSet.tabNotSellableDatevOPs, "OPKtoNr=" & dr.KtoNr.ToString, "", DataViewRowState.CurrentRows)
                For Each drv As DataRowView In MyView
                    Dim drDebtorOp As dtsSELVEVELSession.tabNotSellableDatevOPsRow = drv.Row
                    drDebtorOp.Delete()
                Next
            End Using

            ' AcceptChanges after Delete removes the rows from the table instead of leaving them
            ' marked Deleted.
            Me._Session.DataSet.tabNotSellableDatevOPs.AcceptChanges()
            dr.Delete()
            Me._Session.DataSet.tabNotSellableDatevDebtors.AcceptChanges()
        End If

    End Sub

    Friend Function HasUnworkedNotSellableDebtors() As Boolean
        Dim ReturnValue As Boolean = False

        ' Uses the same HasError filter as Validate, so this is True while any flagged debtor is
        ' still present.
        Using MyView As New DataView(Me._Session.DataSet.tabNotSellableDatevDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
            If MyView.Count > 0 Then
                ReturnValue = True
            End If
        End Using
        Return ReturnValue
    End Function


#End Region

End Class
