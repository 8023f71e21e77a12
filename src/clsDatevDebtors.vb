''' <summary>
''' Holds the debtor rules for a session: views over the session table tabDatevDebtors, a check
''' whether an account number exists, and EvaluateDebtorFields, which decides per debtor row whether
''' it is included or excluded. EvaluateDebtorFields reads the field name, operator, comparison
''' value and use mode from the mandate settings row reached through clsDatev. It returns a UseMode
''' with a German remark. Two lookup collections, the operable field names and the use-mode table,
''' are built on first access and cached until Dispose. After Dispose both properties return
''' Nothing.
''' </summary>
Friend Class clsDatevDebtors
    Implements IDisposable

#Region "Type definitions"

    ''' <summary>
    ''' The numeric values match the UseModeID rows built in DatevFieldUseModes and are compared
    ''' with the settings' DatevFieldUseMode. None (-1) is also the result when rule-based
    ''' assignment is switched off.
    ''' </summary>
    Friend Enum DatevFieldUseMode
        None = -1
        Include = 0
        Exclude = 1
    End Enum
    ''' <summary>
    ''' Returned by EvaluateDebtorFields: the decided mode plus a German remark naming the rule that
    ''' produced it.
    ''' </summary>
    Friend Structure EvaluateDebtorFieldsResult
        Public UseMode As clsDatevDebtors.DatevFieldUseMode
        Public Remarks As String
    End Structure
#End Region

#Region "Members"

    Private _Datev As clsDatev = Nothing
    ''' <summary>
    ''' Lazy cache filled on the first read of DatevDebtorOperatableFields and released by Dispose.
    ''' </summary>
    Private _DatevDebtorOperatableFields As Generic.List(Of String) = Nothing
    ''' <summary>
    ''' Lazy cache filled on the first read of DatevFieldUseModes and disposed by Dispose.
    ''' </summary>
    Private _DatevFieldsUseModesTable As DataTable = Nothing
    ''' <summary>
    ''' Set by Dispose; once True, the lazy properties stop building their caches.
    ''' </summary>
    Private _DisposedValue As Boolean = False

#End Region

#Region "Constructor"

    Friend Sub New(ByVal Datev As clsDatev)
        Me._Datev = Datev

    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property Parent As clsDatev
        Get
            Return Me._Datev
        End Get
    End Property

    Friend ReadOnly Property DatevDebtorsView As System.Data.DataView
        Get
            ' A new view on each call, over current rows with no filter or sort; the caller owns
            ' it.
            Return New System.Data.DataView(Me._Datev.Parent.DataSet.tabDatevDebtors, "", "", DataViewRowState.CurrentRows)
        End Get
    End Property

    Friend ReadOnly Property DatevDebtorOperatableFields As Generic.List(Of String)
        Get
            If Me._DisposedValue = False Then
                ' Built once, in this order: the empty string at index 0, then AnsprechpKunde and
                ' Infoinhalt1 to Infoinhalt10.
                If Me._DatevDebtorOperatableFields Is Nothing Then
                    Me._DatevDebtorOperatableFields = New Generic.List(Of String)
                    Me._DatevDebtorOperatableFields.Add("")
                    Me._DatevDebtorOperatableFields.Add("AnsprechpKunde")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt1")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt2")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt3")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt4")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt5")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt6")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt7")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt8")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt9")
                    Me._DatevDebtorOperatableFields.Add("Infoinhalt10")
                End If
            End If
            ' After Dispose the field is Nothing and the guard above prevents rebuilding, so
            ' Nothing is returned.
            Return Me._DatevDebtorOperatableFields
        End Get
    End Property

    Friend ReadOnly Property DatevFieldUseModes As DataTable
        Get
            If Not Me._DisposedValue Then
                If Me._DatevFieldsUseModesTable Is Nothing Then
                    Me._DatevFieldsUseModesTable = New DataTable("DatevFieldsUseModesTable")
                    With Me._DatevFieldsUseModesTable.Columns
                        .Add(New DataColumn("UseModeID", GetType(Integer)))
                        .Add(New DataColumn("UseMode", GetType(String)))

                    End With
                    With Me._DatevFieldsUseModesTable
                        ' The rows mirror the enum values -1, 0 and 1 with German labels.
                        ' AcceptChanges leaves each row Unchanged, so the table reports no pending
                        ' changes.
                        Dim dr As DataRow = .NewRow
                        dr("UseModeID") = -1
                        dr("UseMode") = "nicht festgelegt"
                        .Rows.Add(dr)
                        dr.AcceptChanges()
                        Dim dr0 As DataRow = .NewRow
                        dr0("UseModeID") = 0
                        dr0("UseMode") = "Debitor einschließen"
                        .Rows.Add(dr0)
                        dr0.AcceptChanges()
                        Dim dr1 As DataRow = .NewRow
                        dr1("UseModeID") = 1
                        dr1("UseMode") = "Debitor ausschließen"
                        .Rows.Add(dr1)
                        dr1.AcceptChanges()

                    End With

                End If
            End If
            Return Me._DatevFieldsUseModesTable
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns False for a missing or empty table, and also when Compute throws, since the
    ''' exception is swallowed. Otherwise it counts the rows whose KtoNr equals DebtorNo through a
    ''' filter expression.
    ''' </summary>
    Friend Function DoesDebtorExist(ByVal DebtorNo As Integer) As Boolean
        Dim functionReturnValue As Boolean = False
        If Me._Datev.Parent.DataSet.tabDatevDebtors IsNot Nothing AndAlso Me._Datev.Parent.DataSet.tabDatevDebtors.Count > 0 Then
            Try
                If CInt(Me._Datev.Parent.DataSet.tabDatevDebtors.Compute("Count(KtoNr)", "KtoNr=" & DebtorNo.ToString)) > 0 Then
                    functionReturnValue = True
                End If

            Catch ex As Exception

            End Try
        End If
        Return functionReturnValue
    End Function

    Friend Function EvaluateDebtorFields(ByVal drDatevDebtor As dtsSELVEVELSession.tabDatevDebtorsRow) As clsDatevDebtors.EvaluateDebtorFieldsResult
        Dim result As clsDatevDebtors.EvaluateDebtorFieldsResult
        result.UseMode = clsDatevDebtors.DatevFieldUseMode.None
        result.Remarks = "Zuordnung über Datev-Feldwerte ist deaktiviert."
        ' Both UseDebtorExport and UseDatevFields must be True; otherwise the result stays None
        ' with the "deactivated" remark.
        If Me._Datev.DatevSettings.MandateSettingsRow.UseDebtorExport = True AndAlso Me._Datev.DatevSettings.MandateSettingsRow.UseDatevFields = True Then
            Dim Match As Boolean = False
            ' The column named by DatevFieldName is read from the row, and a DBNull value becomes
            ' an empty string. Both sides are trimmed and lower-cased, so comparisons ignore case
            ' and surrounding spaces.
            Dim fieldValue As String = drDatevDebtor.Item(Me._Datev.DatevSettings.MandateSettingsRow.DatevFieldName).ToString.Trim.ToLower
            Dim fieldComparisionValue As String = Me._Datev.DatevSettings.MandateSettingsRow.DatevFieldValue.Trim.ToLower

            ' Operator texts must equal these German labels exactly. The unselected label and any
            ' unknown text throw instead of falling back. An empty comparison value makes
            ' "enthält", "beginnt mit" and "endet mit" match every row, because .NET finds the
            ' empty string in any string.
            Select Case Me._Datev.DatevSettings.MandateSettingsRow.DatevFieldOperator
                Case "nicht ausgewählt"
                    Throw New ApplicationException("Operator für Debitorenzuordnung wurde nicht fesgelegt")
                Case "enthält"
                    If fieldValue.Contains(fieldComparisionValue) Then
                        Match = True
                    End If
                Case "enthält nicht"
                    If fieldValue.Contains(fieldComparisionValue) = False Then
                        Match = True
                    End If
                ' The two emptiness tests ignore the comparison value.
                Case "ist leer"
                    If fieldValue.Length = 0 Then
                        Match = True
                    End If
                Case "ist nicht leer"
                    If fieldValue.Length > 0 Then Match = True
                Case "beginnt mit"
                    If fieldValue.StartsWith(fieldComparisionValue) Then
                        Match = True
                    End If
                Case "endet mit"
                    If fieldValue.EndsWith(fieldComparisionValue) Then
                        Match = True
                    End If
                Case "ist gleich"
                    If fieldValue = fieldComparisionValue Then
                        Match = True
                    End If
                Case "ist nicht gleich"
                    If fieldValue <> fieldComparisionValue Then
                        Match = True
                    End If
                Case Else
                    Throw New ApplicationException("Unbekannter Operator " & Me._Datev.DatevSettings.MandateSettingsRow.DatevFieldOperator)
            End Select
            ' Starts from Exclude, and only two combinations lift it to Include: a match under
            ' mode Include, or a miss under mode Exclude. Example: operator "beginnt mit", value
            ' "VIP", field " Vip-Kunde " gives "vip-kunde", which matches. With mode Include the
            ' result is Include; with mode Exclude it stays Exclude. A stored mode of -1 always
            ' ends here as Exclude.
            result.UseMode = clsDatevDebtors.DatevFieldUseMode.Exclude
            result.Remarks = "Ausschluss über Datev-Ein- / Ausschlussregel."
            If Match = True Then
                ' Evaluates as (mode = Include) = True, so it is the plain test for mode Include.
                If Me._Datev.DatevSettings.MandateSettingsRow.DatevFieldUseMode = clsDatevDebtors.DatevFieldUseMode.Include = True Then
                    result.UseMode = clsDatevDebtors.DatevFieldUseMode.Include
                    result.Remarks = "Einschluss über Datev-Debitorenstammdatenfeld"
                End If
            Else

                ' Inverted rule: under Exclude only matching debtors are excluded, so a miss
                ' includes the debtor.
                If Me._Datev.DatevSettings.MandateSettingsRow.DatevFieldUseMode = clsDatevDebtors.DatevFieldUseMode.Exclude Then
                    result.UseMode = clsDatevDebtors.DatevFieldUseMode.Include
                    result.Remarks = "Einschluss über Datev-Debitorenstammdatenfeld (Ausschluss trifft nicht zu)"
                End If
            End If

        End If
        Return result
    End Function

#Region "IDisposable Support"

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The table is disposed only when disposing is True, while the list is cleared in either
        ' case. The flag is set afterwards, so a repeated call does nothing further.
        If Not Me._DisposedValue Then
            If disposing Then
                If Me._DatevFieldsUseModesTable IsNot Nothing Then
                    Me._DatevFieldsUseModesTable.Clear()
                    Me._DatevFieldsUseModesTable.AcceptChanges()
                    Me._DatevFieldsUseModesTable.Dispose()
                    Me._DatevFieldsUseModesTable = Nothing
                End If
            End If
            If Me._DatevDebtorOperatableFields IsNot Nothing Then
                Me._DatevDebtorOperatableFields.Clear()
                Me._DatevDebtorOperatableFields = Nothing
            End If

        End If
        Me._DisposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub

#End Region

#End Region

End Class
