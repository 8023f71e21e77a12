''' <summary>
''' Manages not-sellable debtors in the session dataset. Moving one debtor first ensures
''' tabKnockAccounts has a row for its KtoNr: it adds one with Name1 as the description, or fills an
''' empty description on the existing row. It then deletes the debtor's rows in
''' tabNotSellableAddisonOps matched by OPKtoNr, and finally deletes the debtor row itself.
''' AcceptChanges follows each step, so additions and deletions are committed at once rather than
''' kept as pending changes. The bulk move walks the debtors sorted by KtoNr and returns the count
''' taken before the loop. Validate clears every row error, then tags each HasError row with message
''' 768's text and reports 768, or -1 when none is flagged.
''' </summary>
Friend Class clsAddisonDebtorsNotSellable

  Private _Addison As clsAddison = Nothing
  Private _Session As clsSELVEVELSession = Nothing

  Friend Sub New(Addison As clsAddison)
    _Addison = Addison
    _Session = _Addison.Parent
  End Sub

  Friend ReadOnly Property Parent As clsAddison
    Get
      Return _Addison
    End Get
  End Property

  Friend ReadOnly Property AddisonDebtorsNotSellableView As DataView
    Get
      Return New DataView(_Session.DataSet.tabNotSellableAddisonDebtors, "", "KtoNr", DataViewRowState.CurrentRows)
    End Get
  End Property

  Friend Function MoveNotSellAbleAddisonDebtorsToKnockOutList() As Integer
    Dim r As Integer = 0
    Using DvWork As New DataView(_Session.DataSet.tabNotSellableAddisonDebtors, "", "KtoNr", DataViewRowState.CurrentRows)
      r = DvWork.Count
      For Each drV As DataRowView In DvWork
        Dim drW As dtsSELVEVELSession.tabNotSellableAddisonDebtorsRow = drV.Row
        MoveNotSellAbleAddisonDebtorToKnockOutList(drW.ID)
      Next
    End Using
    Return r
  End Function

  Friend Sub MoveNotSellAbleAddisonDebtorToKnockOutList(AddisonDebtorID As Integer)
    Dim drNSAD As dtsSELVEVELSession.tabNotSellableAddisonDebtorsRow = _Session.DataSet.tabNotSellableAddisonDebtors.FindByID(AddisonDebtorID)
    If drNSAD IsNot Nothing Then
      Dim DvWork As New DataView(_Session.DataSet.tabKnockAccounts, "KnockAccountNo=" & drNSAD.KtoNr.ToString.Trim,
        "", DataViewRowState.CurrentRows)
      Try
        If DvWork.Count = 0 Then
          _Session.DataSet.tabKnockAccounts.AddtabKnockAccountsRow(drNSAD.KtoNr, drNSAD.Name1)
        End If
        If DvWork.Count > 0 Then
          Dim drKA As dtsSELVEVELSession.tabKnockAccountsRow = DvWork(0).Row
          If drKA.Description.Trim.Length = 0 Then
            drKA.Description = drNSAD.Name1
          End If
        End If
        _Session.DataSet.tabKnockAccounts.AcceptChanges()
      Finally
        If DvWork IsNot Nothing Then DirectCast(DvWork, IDisposable).Dispose()
      End Try
      Using DvDelete As New DataView(_Session.DataSet.tabNotSellableAddisonOps, "OPKtoNr=" & drNSAD.KtoNr.ToString, "", DataViewRowState.CurrentRows)
        For Each drV As DataRowView In DvDelete
          Dim drW As dtsSELVEVELSession.tabNotSellableAddisonOpsRow = drV.Row
          drW.Delete()
        Next
      End Using
      _Session.DataSet.tabNotSellableAddisonOps.AcceptChanges()
      drNSAD.Delete()
      _Session.DataSet.tabNotSellableAddisonDebtors.AcceptChanges()
    End If
  End Sub

  Friend Function HasUnworkedNotSellableDebtors() As Boolean
    Dim r As Boolean = False
    Using DvWork As New DataView(_Session.DataSet.tabNotSellableAddisonDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
      If DvWork.Count > 0 Then
        r = True
      End If
    End Using
    Return r
  End Function

  Friend Function Validate() As clsSELVEVELBase.ValidateResult
    Dim r As New clsSELVEVELBase.ValidateResult
    r.MessageID = -1
    r.InvalidFieldName = ""
    r.LogicObject = Me
    Dim strMsg As String = _Session.Parent.Messenger.Message(768).Text
    _Session.DataSet.tabNotSellableAddisonDebtors.AcceptChanges()
    For Each drV As DataRow In _Session.DataSet.tabNotSellableAddisonDebtors.Rows
      drV.ClearErrors()
      drV.AcceptChanges()
    Next
    Using DvWork As New DataView(_Session.DataSet.tabNotSellableAddisonDebtors, "HasError=True", "", DataViewRowState.CurrentRows)
      For Each drV As DataRowView In DvWork
        Dim drW As DataRow = drV.Row
        drW.RowError = strMsg
        drW.AcceptChanges()
        r.MessageID = 768
      Next
    End Using
    Return r
  End Function

End Class
