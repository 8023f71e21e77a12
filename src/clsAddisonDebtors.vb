''' <summary>
''' Reads the session dataset's tabAddisonDebtors table. The view returns all current rows,
''' unfiltered and unsorted. DoesDebtorExist counts rows whose KtoNr matches through
''' DataTable.Compute, and returns False when the table is missing or empty, or when Compute throws.
''' </summary>
Friend Class clsAddisonDebtors

  Private _Addison As clsAddison = Nothing

  Friend Sub New(Addison As clsAddison)
    _Addison = Addison
  End Sub

  Friend ReadOnly Property Parent As clsAddison
    Get
      Return _Addison
    End Get
  End Property

  Friend ReadOnly Property AddisonDebtorsView As DataView
    Get
      Return New DataView(_Addison.Parent.DataSet.tabAddisonDebtors, "", "", DataViewRowState.CurrentRows)
    End Get
  End Property

  Friend Function DoesDebtorExist(DebtorNo As Integer) As Boolean
    Dim r As Boolean = False
    If _Addison.Parent.DataSet.tabAddisonDebtors IsNot Nothing AndAlso
      _Addison.Parent.DataSet.tabAddisonDebtors.Count > 0 Then
      Try
        If CInt(_Addison.Parent.DataSet.tabAddisonDebtors.Compute("Count(KtoNr)", "KtoNr=" & DebtorNo.ToString)) > 0 Then
          r = True
        End If
      Catch ex As Exception
      End Try
    End If
    Return r
  End Function

End Class
