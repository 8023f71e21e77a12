''' <summary>
''' Kümmert sich um die Geschäftskonten
''' </summary>
Friend Class clsCashAccounts
    ''' <summary>
    ''' Session whose DataSet holds tabCashAccounts; views and duplicate lookups read from it.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Messenger of the session's parent, used either to show messages or to produce error texts.
    ''' </summary>
    Private _Messenger As dekodiUniversal.Messenger = Nothing
    Private _AccountValidator As dekodiUniversal.Validators.IntegerValidator = Nothing

    Friend Sub New(ByVal Session As clsSELVEVELSession)
        _Session = Session
        _Messenger = _Session.Parent.Messenger

        ' A single validator is reused for every cash account number check, and its bounds also
        ' become message parameters.
        _AccountValidator = New dekodiUniversal.Validators.IntegerValidator("CashAccountNo")
        With _AccountValidator
            .BasicType = GetType(Integer)
            ' Accepted range is 1 to 99999999, with zero and an empty value rejected.
            .LowerBound = 1
            .UpperBound = 99999999
            .ZeroAllowed = False
            .EmptyAllowed = False
            .GeneralMessage = 29  'MESSAGE_SELVEVEL_CASH_ACCOUNT_NUMBER_NOT_VALID 29     Kontonummer ist ungültig
        End With

    End Sub

    Friend ReadOnly Property Parent As clsSELVEVELSession
        Get
            Parent = _Session
        End Get
    End Property

    Friend ReadOnly Property CashAccountsView As DataView
        Get
            ' Builds a new unfiltered view on each access, sorted by CashAccountNo with current
            ' rows only, so deleted rows are not checked.
            Return New DataView(_Session.DataSet.tabCashAccounts, "", "CashAccountNo", DataViewRowState.CurrentRows)
        End Get
    End Property

    ''' <summary>
    ''' Validates what the user typed into a cash account grid cell; only a DataGridViewCell is
    ''' accepted, and Nothing or other objects throw ArgumentException.
    ''' </summary>
    Friend Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .LogicObject = Me, .InvalidFieldName = ""}
        Dim fControl As Boolean = False
        Dim ValueAsString As String = ""
        Dim fControlHasValidEditedValue As Boolean = True
        Dim dgvCellFromControl As DataGridViewCell = Nothing

        Dim FieldName As String = ""
        Dim dr As dtsSELVEVELSession.tabCashAccountsRow = Nothing

        If Control Is Nothing Then
            Throw New ArgumentException("Control wurde nicht angegeben!")
        End If

        If fControl = False Then
            If TypeOf Control Is DataGridViewCell Then
                dgvCellFromControl = CType(Control, DataGridViewCell)
                fControl = True

                ' The new-entry placeholder row has no data row behind it, so it is skipped and
                ' MessageID stays -1.
                If dgvCellFromControl.OwningRow.IsNewRow = True Then
                    fControlHasValidEditedValue = False
                Else

                    ValueAsString = dgvCellFromControl.EditedFormattedValue.ToString

                End If


            End If

        End If
        If fControl = False Then
            Throw New ArgumentException("Control wird nicht unterstützt!")
        End If

        If fControlHasValidEditedValue = True Then

            Dim oDGR As DataGridViewRow = CType(Control, DataGridViewCell).OwningRow

            If oDGR Is Nothing OrElse oDGR.DataBoundItem Is Nothing Then
                fControlHasValidEditedValue = False
            End If

            If fControlHasValidEditedValue = True Then
                ' The bound item resolves to the typed row whether the grid binds DataRowView
                ' items or DataRow items.
                If TypeOf oDGR.DataBoundItem Is DataRowView Then
                    dr = CType(CType(oDGR.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabCashAccountsRow)
                End If
                If TypeOf oDGR.DataBoundItem Is DataRow Then
                    dr = CType(oDGR.DataBoundItem, dtsSELVEVELSession.tabCashAccountsRow)
                End If
            End If
        End If


        If fControlHasValidEditedValue = True Then

            FieldName = clsUniversal.GetControlDataProperty(Control)
            If FieldName = "" Then Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")

            ' The typed text is checked rather than the stored value, so errors appear before the
            ' edit is committed.
            rc = Me.Validate(dr, FieldName, ValueAsString)


            ' Controls mit Validierungs-Feedback reagieren hier
            If dgvCellFromControl IsNot Nothing Then
                ' Previous error texts of this column and row are cleared before the new result is
                ' applied.
                dr.SetColumnError(FieldName, "")
                dr.RowError = ""


                If rc.MessageID >= 0 Then
                    If fShowMsg = True Then
                        _Messenger.Message(rc.MessageID).Show(rc.MsgParams)
                    End If

                    ' Without a message, the specific text goes to the column and message 754 to
                    ' the row, so the grid marks both the cell and the row.
                    If fShowMsg = False Then
                        dr.SetColumnError(FieldName, _Messenger.Message(rc.MessageID).Text(rc.MsgParams))
                        dr.RowError = _Messenger.Message(754).Text
                    End If


                End If

                ' hier geht der Aufruf des DataSetters nicht durch.
                dgvCellFromControl.Value = ValueAsString
                ' deshalb Zellenvalidierungen explizit anstoßen
                dgvCellFromControl.DataGridView.UpdateCellValue(dgvCellFromControl.ColumnIndex, dgvCellFromControl.RowIndex)

            End If

        End If

        Validate = rc

    End Function

    ''' <summary>
    ''' Hier werden alle Datensätze validiert
    ''' </summary>
    Friend Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        ' Every current row is checked without stopping at the first failure, so all bad rows get
        ' error texts. The result is 754 if any row fails, 755 when there are no rows, else -1.
        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .InvalidFieldName = "", .LogicObject = Me}
        Dim ActiveRowFound As Boolean

        ActiveRowFound = False

        For Each dvr As DataRowView In CashAccountsView

            ActiveRowFound = True
            Dim dr As dtsSELVEVELSession.tabCashAccountsRow = CType(dvr.Row, dtsSELVEVELSession.tabCashAccountsRow)
            If Me.Validate(dr).MessageID <> -1 Then
                rc.MessageID = 754
            End If

        Next

        If rc.MessageID = -1 And ActiveRowFound = False Then
            rc.MessageID = 755
        End If

        Return rc

    End Function


    ''' <summary>
    ''' Checks a stored row by running every column through the field rules, using the column's
    ''' stored value as text.
    ''' </summary>
    Private Function Validate(ByVal dr As dtsSELVEVELSession.tabCashAccountsRow) As clsSELVEVELBase.ValidateResult

        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .InvalidFieldName = "", .LogicObject = Me}
        Dim fRowHasError As Boolean = False
        Dim fValidateRow As Boolean = True

        If dr Is Nothing Then fValidateRow = False
        If fValidateRow = True Then If dr.RowState = DataRowState.Detached Or dr.RowState = DataRowState.Deleted Then fValidateRow = True

        If fValidateRow = True Then

            ' Clears earlier errors so only this pass's results remain.
            dr.ClearErrors()

            ' Alles durchlaufen
            For Each oColumn As DataColumn In dr.Table.Columns

                ' Element validieren
                Dim rcP As clsSELVEVELBase.ValidateResult = Validate(dr, oColumn.ColumnName, dr(oColumn.ColumnName).ToString)

                ' Fehler aufgetreten?
                If rcP.MessageID >= 0 Then

                    fRowHasError = True
                    ' The column text carries the specific message, while the row text only says
                    ' the row failed.
                    dr.SetColumnError(oColumn.ColumnName, _Messenger.Message(rcP.MessageID).Text(rcP.MsgParams))


                End If

            Next

            If fRowHasError = True Then
                dr.RowError = _Messenger.Message(754).Text
                rc.MessageID = 754
            End If

        End If

        Return rc

    End Function

    ''' <summary>
    ''' Returns MessageID -1 when Value is acceptable for FieldName, otherwise a message number and
    ''' its parameters.
    ''' </summary>
    Private Function Validate(ByVal drCurrAcc As dtsSELVEVELSession.tabCashAccountsRow, ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult

        Dim rc As Integer = -1
        Dim Parameters As String() = New String() {}
        Dim result As clsSELVEVELBase.ValidateResult

        Select Case FieldName
            ' ID and Description carry no rules; any column not listed here throws, so the table
            ' may hold only these three columns.
            Case "ID", "Description"


            Case "CashAccountNo"
                ' On a range failure the validator supplies the message number, and the bounds "1"
                ' and "99999999" become its parameters.
                If _AccountValidator.Validate(Value) = False Then
                    rc = CType(_AccountValidator.InValidateMessage, Integer)
                    Parameters = New String(2) {}
                    Parameters(0) = _AccountValidator.LowerBound.ToString
                    Parameters(1) = _AccountValidator.UpperBound.ToString
                End If
                If rc = -1 Then
                    ' Looks for another current row with the same number, leaving out this row by
                    ' ID. For example, checking ID 5 with value 300 while ID 3 holds 300 gives the
                    ' filter "CashAccountNo=300 AND ID<>5", count 1, and parameter "300".
                    Using dv As New DataView(_Session.DataSet.tabCashAccounts, "CashAccountNo=" & Value.ToString & " AND ID<>" & drCurrAcc.ID.ToString, "", DataViewRowState.CurrentRows)
                        If dv IsNot Nothing AndAlso dv.Count > 0 Then
                            rc = 756     'MESSAGE_SELVEVEL_CASH_ACCOUNT_ALREADY_USED 756
                            Parameters = New String(1) {}
                            Parameters(0) = Value
                        End If
                    End Using
                End If

            Case Else
                ' Unknown field names throw instead of returning a MessageID.
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")

        End Select

        result.MessageID = rc
        result.MsgParams = Parameters
        result.InvalidFieldName = FieldName
        result.LogicObject = Me
        Validate = result

    End Function

End Class
