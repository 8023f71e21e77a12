''' <summary>
''' Queries Addison open-item data in the session dataset.
''' HasAutoMatchedOPsWithForeignCurrencyObligo looks at each obligo whose CurrencyCode is not 'EUR'.
''' It returns True at the first one that has a tabIncludedAccounts row with the same
''' SELVEVELObligoNr, and False when none does. AddisonOPsView returns the current rows of
''' tabAddisonOP, with the caller's filter and sort passed through unchanged.
''' </summary>
Friend Class clsAddisonOPs

  Private _Addison As clsAddison = Nothing

  Friend Sub New(Addison As clsAddison)
    _Addison = Addison
  End Sub

  Friend ReadOnly Property Parent As clsAddison
    Get
      Return _Addison
    End Get
  End Property

  Friend ReadOnly Property HasAutoMatchedOPsWithForeignCurrencyObligo As Boolean
    Get
      Dim r As Boolean = False
      Using DvObligos As New DataView(_Addison.Parent.DataSet.tabSELVEVELObligos, "CurrencyCode<>'EUR'", "", DataViewRowState.CurrentRows)
        For Each drVObl As DataRowView In DvObligos
          Dim drObligo As dtsSELVEVELSession.tabSELVEVELObligosRow = drVObl.Row
          Dim DvAutoMatchedOps As New DataView(_Addison.Parent.DataSet.tabIncludedAccounts, "SELVEVELObligoNr= " & drObligo.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)
          Try
            If DvAutoMatchedOps.Count > 0 Then
              r = True
              Exit For
            End If
          Finally
            If DvAutoMatchedOps IsNot Nothing Then DirectCast(DvAutoMatchedOps, IDisposable).Dispose()
          End Try
        Next
      End Using
      Return r
    End Get
  End Property

  Friend Function AddisonOPsView(Filter As String, Sort As String) As DataView
    Return New DataView(_Addison.Parent.DataSet.tabAddisonOP, Filter, Sort, DataViewRowState.CurrentRows)
  End Function

End Class
