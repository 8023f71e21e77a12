''' <summary>
''' Validates bank-account rows of the session data set's tabBankAccounts table in three ways: for a
''' grid cell being edited, for one grid row, or for every current row. All three funnel into the
''' private field check. That check accepts ID and Description as they are, range-checks
''' BankAccountNo with the integer validator built in the constructor, and then rejects a number
''' already held by another row. Results travel as ValidateResult values whose MessageID is -1 when
''' valid. Failures are either shown through the session's Messenger or written into the DataRow
''' column and row error texts. AcceptChanges and RejectChanges settle pending edits of the same
''' table.
''' </summary>
Friend Class clsBankAccounts
    ''' <summary>
    ''' Session whose DataSet holds tabBankAccounts; every view, duplicate lookup and commit in this
    ''' class goes through it.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Taken from the session's parent; turns a message number plus parameters into either a shown
    ''' message or an error text.
    ''' </summary>
    Private _Messenger As dekodiUniversal.Messenger = Nothing
    Private _AccountValidator As dekodiUniversal.Validators.IntegerValidator = Nothing

    Friend Sub New(ByVal Session As clsSELVEVELSession)
        _Session = Session
        _Messenger = _Session.Parent.Messenger

        ' One validator is built here and reused for every account-number check, so its bounds
        ' also supply the message parameters on a range failure.
        _AccountValidator = New dekodiUniversal.Validators.IntegerValidator("BankAccountNo")
        With _AccountValidator
            .BasicType = GetType(Integer)
            ' Accepted range is 1 to 99999999, with zero and an empty value rejected.
            .LowerBound = 1
            .UpperBound = 99999999
            .ZeroAllowed = False
            .EmptyAllowed = False
            .GeneralMessage = 28
        End With
    End Sub

    Friend ReadOnly Property Parent As clsSELVEVELSession
        Get
            Parent = _Session
        End Get
    End Property

    Friend ReadOnly Property BankAccountsView As DataView
        Get
            ' Builds a fresh unfiltered view on every access, sorted by BankAccountNo and holding
            ' only current rows, so deleted rows are left out of the full-table check.
            Return New DataView(_Session.DataSet.tabBankAccounts, "", "BankAccountNo", DataViewRowState.CurrentRows)
        End Get
    End Property

    ''' <summary>
    ''' Commits every pending insert, edit and delete in tabBankAccounts.
    ''' </summary>
    Friend Sub AcceptChanges()
        _Session.DataSet.tabBankAccounts.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Undoes pending changes, then accepts so the table is left without pending row states.
    ''' </summary>
    Friend Sub RejectChanges()
        _Session.DataSet.tabBankAccounts.RejectChanges()
        _Session.DataSet.tabBankAccounts.AcceptChanges()
    End Sub


    ''' <summary>
    ''' Checks the value a user is typing in a grid cell before it is stored; only a
    ''' DataGridViewCell is supported, and Nothing or any other object raises ArgumentException.
    ''' </summary>
    Friend Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .LogicObject = Me, .InvalidFieldName = ""}
        Dim fControl As Boolean = False
        Dim ValueAsString As String = ""
        Dim fControlHasValidEditedValue As Boolean = True
        Dim dgvCellFromControl As DataGridViewCell = Nothing

        Dim FieldName As String = ""
        Dim dr As dtsSELVEVELSession.tabBankAccountsRow = Nothing

        If Control Is Nothing Then
            Throw New ArgumentException("Control wurde nicht angegeben!")
        End If

        If fControl = False Then
            If TypeOf Control Is DataGridViewCell Then
                dgvCellFromControl = CType(Control, DataGridViewCell)
                fControl = True

                ' The grid's placeholder row for new entries has no bound data row yet, so it is
                ' skipped and the result stays at MessageID -1.
                If dgvCellFromControl.OwningRow.IsNewRow = True Then
                    fControlHasValidEditedValue = False
                Else

                    ' Uses the edited formatted text, i.e. what the user typed, not the value
                    ' already stored in the data row.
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
                ' The bound item may be a DataRowView, when the grid is bound to a view, or the
                ' DataRow itself; both resolve to the typed row.
                If TypeOf oDGR.DataBoundItem Is DataRowView Then
                    dr = CType(CType(oDGR.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabBankAccountsRow)
                End If
                If TypeOf oDGR.DataBoundItem Is DataRow Then
                    dr = CType(oDGR.DataBoundItem, dtsSELVEVELSession.tabBankAccountsRow)
                End If
            End If
        End If


        If fControlHasValidEditedValue = True Then

            ' The column name comes from the cell's data binding and selects which rule the field
            ' check applies.
            FieldName = clsUniversal.GetControlDataProperty(Control)
            If FieldName = "" Then Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")

            rc = Me.Validate(dr, FieldName, ValueAsString)


            ' Controls mit Validierungs-Feedback reagieren hier
            If dgvCellFromControl IsNot Nothing Then
                ' Old error texts for this column and row are cleared first, so a corrected value
                ' removes the marker and only the current result is put back.
                dr.SetColumnError(FieldName, "")
                dr.RowError = ""


                If rc.MessageID >= 0 Then
                    ' With fShowMsg the message is shown at once; otherwise it becomes the column
                    ' error and the row gets message 749, so the grid shows error markers.
                    If fShowMsg = True Then
                        _Messenger.Message(rc.MessageID).Show(rc.MsgParams)
                    End If

                    If fShowMsg = False Then
                        dr.SetColumnError(FieldName, _Messenger.Message(rc.MessageID).Text(rc.MsgParams))
                        dr.RowError = _Messenger.Message(749).Text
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
    ''' Checks every cell of a grid row and stops at the first failing cell. Cells are checked
    ''' without messages, so they leave error texts, and at most one message is shown at the end. A
    ''' Nothing row passes with MessageID -1.
    ''' </summary>
    Friend Function Validate(ByVal dgr As DataGridViewRow, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .InvalidFieldName = "", .LogicObject = Me}
        Dim fActiveRow As Boolean = True

        If dgr Is Nothing Then fActiveRow = False


        If fActiveRow = True Then

            For Each dgc As DataGridViewCell In dgr.Cells

                Dim rcCell As clsSELVEVELBase.ValidateResult = Validate(dgc, False)
                If rcCell.MessageID <> -1 Then
                    ' Validierungsfehler wurde gefunden.
                    rc = rcCell
                    Exit For
                End If

            Next


            If fShowMsg = True And rc.MessageID <> -1 Then
                _Messenger.Message(rc.MessageID).Show(rc.MsgParams)
            End If

        End If

        Validate = rc

    End Function

    ''' <summary>
    ''' Checks all current rows and does not stop after a failure, so each bad row gets its error
    ''' texts. Returns 749 if any row fails, 750 if there are no current rows, otherwise -1. For
    ''' example, two rows sharing a number both fail, giving 749.
    ''' </summary>
    Friend Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .InvalidFieldName = "", .LogicObject = Me}
        Dim ActiveRowFound As Boolean

        ActiveRowFound = False

        For Each dvr As DataRowView In BankAccountsView

            ActiveRowFound = True
            Dim dr As dtsSELVEVELSession.tabBankAccountsRow = CType(dvr.Row, dtsSELVEVELSession.tabBankAccountsRow)
            If Me.Validate(dr).MessageID <> -1 Then
                rc.MessageID = 749
            End If

        Next

        If rc.MessageID = -1 And ActiveRowFound = False Then
            rc.MessageID = 750
        End If

        Return rc

    End Function

    ''' <summary>
    ''' Checks a stored row column by column against the same rules used while editing, passing each
    ''' column's stored value as text.
    ''' </summary>
    Private Function Validate(ByVal dr As dtsSELVEVELSession.tabBankAccountsRow) As clsSELVEVELBase.ValidateResult

        Dim rc As New clsSELVEVELBase.ValidateResult With {.MessageID = -1, .MsgParams = New String() {}, .InvalidFieldName = "", .LogicObject = Me}
        Dim fRowHasError As Boolean = False
        Dim fValidateRow As Boolean = True

        If dr Is Nothing Then fValidateRow = False
        If fValidateRow = True Then If dr.RowState = DataRowState.Detached Or dr.RowState = DataRowState.Deleted Then fValidateRow = True

        If fValidateRow = True Then

            ' Drops earlier error texts so only the results of this pass remain.
            dr.ClearErrors()

            ' Alles durchlaufen
            For Each oColumn As DataColumn In dr.Table.Columns

                ' Element validieren
                Dim rcP As clsSELVEVELBase.ValidateResult = Validate(dr, oColumn.ColumnName, dr(oColumn.ColumnName).ToString)

                ' Fehler aufgetreten?
                If rcP.MessageID >= 0 Then

                    fRowHasError = True
                    ' Each failing column gets its own specific text, while the row error only
                    ' records that something in the row failed.
                    dr.SetColumnError(oColumn.ColumnName, _Messenger.Message(rcP.MessageID).Text(rcP.MsgParams))


                End If

            Next

            If fRowHasError = True Then
                dr.RowError = _Messenger.Message(749).Text
                rc.MessageID = 749
            End If

        End If

        Return rc


    End Function

    ''' <summary>
    ''' Field rules: returns MessageID -1 when Value is acceptable for FieldName in row drCurrAcc,
    ''' otherwise a message number with its parameters.
    ''' </summary>
    Private Function Validate(ByVal drCurrAcc As dtsSELVEVELSession.tabBankAccountsRow, ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult

        Dim rc As Integer = -1
        Dim Parameters As String() = New String() {}
        Dim result As clsSELVEVELBase.ValidateResult

        Select Case FieldName
            ' No rules apply to these columns, so they always pass.
            Case "ID", "Description"


            Case "BankAccountNo"
                ' On a range failure the message number comes from the validator and the
                ' parameters are its bounds, "1" and "99999999".
                If _AccountValidator.Validate(Value) = False Then
                    rc = CType(_AccountValidator.InValidateMessage, Integer)
                    Parameters = New String(2) {}
                    Parameters(0) = _AccountValidator.LowerBound.ToString
                    Parameters(1) = _AccountValidator.UpperBound.ToString
                End If
                ' Uniqueness is checked only once the range check has passed.
                If rc = -1 Then
                    ' Counts other current rows with the same number, excluding this row by ID.
                    ' For example, with rows ID 1 and 2 both holding 100, checking row 2 gives the
                    ' filter "BankAccountNo=100 And ID<>2", which finds row 1 and yields 748 with
                    ' parameter "100".
                    Using dv As New DataView(_Session.DataSet.tabBankAccounts, "BankAccountNo=" & Value.ToString & " And ID<>" & drCurrAcc.ID.ToString, "", DataViewRowState.CurrentRows)
                        If dv IsNot Nothing AndAlso dv.Count > 0 Then
                            rc = 748
                            Parameters = New String(1) {}
                            Parameters(0) = Value
                        End If
                    End Using
                End If

            Case Else
                ' Unknown field names throw rather than returning a MessageID.
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")

        End Select

        result.MessageID = rc
        result.MsgParams = Parameters
        result.InvalidFieldName = FieldName
        result.LogicObject = Me
        Validate = result

    End Function


End Class
