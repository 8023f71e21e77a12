' Imports a semicolon-separated list of included accounts into the session's tabIncludedAccounts
' table, and validates those rows either one grid cell at a time or all at once. The import
' decides where each row's obligo number comes from by how many rows the session's SELVEVEL obligo
' view holds. It empties the table first and reports any problem through the session's messenger,
' together with the line number. Every validation path ends in one field-level routine. The cell
' and row paths turn its message ID into a message box or into error texts on the data row, and a
' message ID of -1 means valid throughout.
Option Explicit On
Option Strict On

Imports System.Text
Imports System.Linq

Imports dekodiUniversal
Imports dekodiUniversal.Validators

Friend Class clsIncludedAccounts

    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing

    ''' <summary>
    ''' Configured once in the constructor and reused by the field validator for every
    ''' IncludedAccountNo check, so its bounds also supply the message parameters.
    ''' </summary>
    Private _AccountValidator As IntegerValidator = Nothing

    Friend Sub New(ByVal Session As clsSELVEVELSession)
        _Session = Session
        _Messenger = _Session.Parent.Messenger

        ' Account numbers must be whole numbers from 1 to 999999999 and may not be zero or empty;
        ' its message ID is returned when a value fails.
        _AccountValidator = New dekodiUniversal.Validators.IntegerValidator("IncludedAccountNo")
        With _AccountValidator
            .BasicType = GetType(Integer)
            .LowerBound = 1
            .UpperBound = 999999999
            .ZeroAllowed = False
            .EmptyAllowed = False
            .GeneralMessage = 665
        End With
    End Sub

    Friend ReadOnly Property Parent() As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    ''' <summary>
    ''' Builds a new unfiltered view on each call, holding only current (not deleted) rows sorted by
    ''' account number; the all-rows validation iterates it.
    ''' </summary>
    Friend ReadOnly Property IncludedAccountsView() As System.Data.DataView
        Get
            Return New System.Data.DataView(_Session.DataSet.tabIncludedAccounts,
                                            "", "IncludedAccountNo", DataViewRowState.CurrentRows)
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of imported rows, or -1 after any error, each error having already been
    ''' shown as a message. Rows added before a failing line stay in the table even though -1 is
    ''' returned.
    ''' </summary>
    Friend Function ImportIncludedAccountsCSV(ByVal Filename As String) As Integer
        Dim AccountCount As Integer = 0
        Dim r As IO.StreamReader = Nothing

        'Akt. SELVEVEL Obligo aus der Session ermitteln
        Dim Obligo As Integer = 0
        Dim AllowSELVEVELObligos As Boolean = False
        ' Counts lines read, including the header, so that messages can name the line that failed.
        Dim LineCount As Integer = 0
        Dim fContinue As Boolean = True

        Dim lstObligos As List(Of Integer) = Nothing

        'Use ZKA Charset
        Dim enc As Encoding = Encoding.GetEncoding(1252)

        ' The number of obligos in the session picks the mode. With none, nothing is imported.
        ' With exactly one, its number is used for every row and the CSV obligo column is ignored.
        ' With several, each CSV row must give one of them.
        Using SELVEVELObligosView As DataView = _Session.SELVEVEL.SELVEVELObligos.SELVEVELObligosView

            Select Case SELVEVELObligosView.Count
                Case 0
                    AccountCount = -1
                    fContinue = False
                    _Messenger.Message(798).Show()

                Case 1
                    Obligo = DirectCast(SELVEVELObligosView(0).Row, dtsSELVEVELSession.tabSELVEVELObligosRow).SELVEVELObligoNr

                Case Is > 1
                    AllowSELVEVELObligos = True

                    'Requisite Obligos
                    lstObligos = (From e In _Session.DataSet.tabSELVEVELObligos
                                  Select e.SELVEVELObligoNr).ToList
            End Select

        End Using


        If fContinue Then

            'Loeschen der tabIncludedAccounts in der Session
            With _Session.DataSet.tabIncludedAccounts
                ' Rejecting, clearing and then accepting leaves the table empty with no pending
                ' changes, so the import always replaces the previous list.
                .RejectChanges()
                .Clear()
                .AcceptChanges()
            End With

            ' If the file cannot be opened, the catch block reports line number 0, because the
            ' counter has not yet been incremented.
            Try
                '-- Einlesen CSV
                r = New IO.StreamReader(Filename, enc)
                LineCount += 1

                'Lesen Kopfzeile
                If r.ReadLine.Trim.ToLower.StartsWith("ktonr;obligonr;beschreibung") = False Then
                    fContinue = False
                    AccountCount = -1
                    _Messenger.Message(799).Show()
                End If

                If fContinue Then
                    While r.EndOfStream = False
                        LineCount += 1

                        ' Splitting keeps empty fields, so "4711;;Kasse" yields three fields with
                        ' an empty obligo. A blank line yields one field and fails the length
                        ' check. Fields after the third are ignored.
                        Dim sline() As String = r.ReadLine.Split(New String() {";"}, StringSplitOptions.None)
                        If sline.Length < 3 Then
                            fContinue = False
                            AccountCount = -1
                            _Messenger.Message(800).Show(LineCount.ToString)
                            Exit While
                        End If

                        'Prepare Values
                        For i = 0 To sline.Length - 1
                            sline(i) = sline(i).Trim
                        Next

                        'Kontonummer
                        Dim CurrentKontonummer As Integer = 0
                        ' For example, "4711" parses to 4711, while "47a1" or an empty field stops
                        ' the import with message 801. Range and duplicate checks are not done
                        ' here; they happen later in Validate.
                        If sline(0).Length = 0 OrElse
                           Int32.TryParse(sline(0), CurrentKontonummer) = False Then
                            fContinue = False
                            AccountCount = -1
                            _Messenger.Message(801).Show(LineCount.ToString)
                            Exit While
                        End If

                        'OnAllowSELVEVELObligos?
                        Dim CurrentObligo As Integer = 0
                        If AllowSELVEVELObligos Then
                            'Obligo aus CSV
                            If sline(1).Length = 0 OrElse
                            Int32.TryParse(sline(1), CurrentObligo) = False Then
                                fContinue = False
                                AccountCount = -1
                                _Messenger.Message(802).Show(LineCount.ToString)
                                Exit While
                            End If

                            ' With obligos 1 and 2 in the session, a CSV row "4711;3;Kasse" stops
                            ' the import with message 803, showing line and obligo 3.
                            If (From e In lstObligos Where e = CurrentObligo).Count = 0 Then
                                fContinue = False
                                AccountCount = -1
                                _Messenger.Message(803).Show(LineCount.ToString, CurrentObligo.ToString)
                                Exit While
                            End If

                        Else
                            '-- SessionObligo verwenden
                            CurrentObligo = Obligo
                        End If

                        'Add AccountData to Session
                        Dim r2 As dtsSELVEVELSession.tabIncludedAccountsRow = _Session.DataSet.tabIncludedAccounts.NewtabIncludedAccountsRow
                        r2.IncludedAccountNo = CurrentKontonummer
                        r2.SELVEVELObligoNr = CurrentObligo
                        r2.Description = sline(2).Trim
                        _Session.DataSet.tabIncludedAccounts.AddtabIncludedAccountsRow(r2)
                        ' Accepting each row right away leaves imported rows Unchanged rather than
                        ' Added.
                        r2.AcceptChanges()

                        AccountCount += 1
                    End While
                End If

                r.Close()
                r.Dispose()
                r = Nothing

                ' The counter is no longer used once the import has finished.
                LineCount = 0 'Ende erfolgreich!!!

            Catch ex As Exception
                ' The reader may still be Nothing if the constructor itself threw.
                If r IsNot Nothing Then
                    r.Close()
                    r.Dispose()
                    r = Nothing
                End If

                fContinue = False
                AccountCount = -1

                _Messenger.Message(804).Show(LineCount.ToString, ex.Message)
            End Try
        End If

        Return AccountCount
    End Function


    ''' <summary>
    ''' Validates one DataGridViewCell against its bound tabIncludedAccounts row, using the value
    ''' currently typed in the editor. Any other control type, or Nothing, throws ArgumentException.
    ''' The grid's placeholder new row is skipped and reported as valid.
    ''' </summary>
    Friend Overloads Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.LogicObject = Me
        Res.InvalidFieldName = ""


        Dim ControlType As Boolean = False
        Dim ControlValue As String = ""
        Dim fValidate As Boolean = True
        Dim CurrentCell As DataGridViewCell = Nothing
        Dim FieldName As String = ""
        Dim CurrentAccRow As dtsSELVEVELSession.tabIncludedAccountsRow = Nothing

        If Control Is Nothing Then Throw New ArgumentException("Control wurde nicht angegeben!")

        If ControlType = False AndAlso TypeOf Control Is DataGridViewCell Then
            CurrentCell = CType(Control, DataGridViewCell)
            ControlType = True

            If CurrentCell.OwningRow.IsNewRow Then
                fValidate = False
            Else
                ' EditedFormattedValue is the text as it stands in the editor, not yet committed,
                ' so the check runs before the value reaches the data row.
                ControlValue = CurrentCell.EditedFormattedValue.ToString
            End If
        End If

        If ControlType = False Then
            Throw New ArgumentException("Control wird nicht unterstützt!")
        End If

        If fValidate Then
            Dim r As DataGridViewRow = CType(Control, DataGridViewCell).OwningRow
            If r Is Nothing OrElse r.DataBoundItem Is Nothing Then fValidate = False

            If fValidate Then
                ' Grids bound through a DataView expose DataRowView items, while grids bound
                ' directly expose DataRow items; both end up as the typed row.
                If TypeOf r.DataBoundItem Is DataRowView Then
                    CurrentAccRow = DirectCast(DirectCast(r.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabIncludedAccountsRow)
                End If
                If TypeOf r.DataBoundItem Is DataRow Then
                    CurrentAccRow = DirectCast(r.DataBoundItem, dtsSELVEVELSession.tabIncludedAccountsRow)
                End If
            End If
        End If

        If fValidate Then
            ' The field name chosen here decides which branch of the field validator runs, so it
            ' must be one of the column names that validator handles.
            FieldName = clsUniversal.GetControlDataProperty(Control)
            If FieldName = "" Then Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")

            Res = Validate(CurrentAccRow, FieldName, ControlValue)

            If Not CurrentCell Is Nothing Then
                ' The row error text is cleared together with this column's error, so the row
                ' message is reset even if other columns still have errors.
                CurrentAccRow.SetColumnError(FieldName, "")
                CurrentAccRow.RowError = ""

                If Res.MessageID >= 0 Then
                    If fShowMsg Then _Messenger.Message(Res.MessageID).Show(Res.MsgParams)
                    ' With no message box, the error is stored on the row instead, as column error
                    ' text plus row error text 757, for the grid to display.
                    If Not fShowMsg Then
                        CurrentAccRow.SetColumnError(FieldName, _Messenger.Message(Res.MessageID).Text(Res.MsgParams))
                        CurrentAccRow.RowError = _Messenger.Message(757).Text
                    End If
                End If

                ' Forces the grid to repaint the cell so the new error state is shown at once.
                CurrentCell.DataGridView.UpdateCellValue(CurrentCell.ColumnIndex, CurrentCell.RowIndex)
            End If
        End If

        Return Res
    End Function

    ''' <summary>
    ''' Runs the row validation over every current row in IncludedAccountsView and returns 757 if at
    ''' least one row fails. The errors remain stored on each failing row.
    ''' </summary>
    Friend Overloads Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.InvalidFieldName = ""
        Res.LogicObject = Me

        For Each drv As DataRowView In Me.IncludedAccountsView
            Dim dr As dtsSELVEVELSession.tabIncludedAccountsRow = CType(drv.Row, dtsSELVEVELSession.tabIncludedAccountsRow)
            If Validate(dr).MessageID <> -1 Then Res.MessageID = 757
        Next

        Return Res
    End Function

    ''' <summary>
    ''' Clears all errors on the row, then checks each column's stored value through the field
    ''' validator. Every column of the table must be one of ID, Description, IncludedAccountNo or
    ''' SELVEVELObligoNr, otherwise the field validator's ArgumentException propagates.
    ''' </summary>
    Private Overloads Function Validate(ByVal dr As dtsSELVEVELSession.tabIncludedAccountsRow) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.InvalidFieldName = ""
        Res.LogicObject = Me

        Dim fRowError As Boolean = False
        Dim sValue As String
        Dim ColName As String


        Dim DoValidate As Boolean = True

        If dr Is Nothing Then DoValidate = False

        If DoValidate Then
            If (dr.RowState = DataRowState.Detached) Or (dr.RowState = DataRowState.Deleted) Then DoValidate = True
        End If

        If DoValidate Then

            dr.ClearErrors()

            For Each c As DataColumn In dr.Table.Columns

                ColName = c.ColumnName
                ' The stored value is checked as text, the same form the cell path passes in from
                ' the editor.
                sValue = dr(c.ColumnName).ToString()

                'Execute Each Validation
                Dim vRes As clsSELVEVELBase.ValidateResult = Validate(dr, ColName, sValue)
                If vRes.MessageID >= 0 Then
                    fRowError = True
                    dr.SetColumnError(ColName, _Messenger.Message(vRes.MessageID).Text(vRes.MsgParams))
                End If
            Next

            If fRowError Then
                dr.RowError = _Messenger.Message(757).Text
                Res.MessageID = 757
            End If
        End If

        Return Res
    End Function


    ''' <summary>
    ''' Returns a message ID of -1 when the value is valid, otherwise a message ID with its
    ''' parameters; the field name is set on the result either way.
    ''' </summary>
    Private Overloads Function Validate(ByVal drCurrAcc As dtsSELVEVELSession.tabIncludedAccountsRow,
                              ByVal FieldName As String,
                              ByVal Value As String) As clsSELVEVELBase.ValidateResult

        Dim MsgID As Integer = -1
        Dim MsgParams As String() = New String() {}

        Select Case FieldName
            Case "ID", "Description"
                '-- Nicht notwendig

            Case "IncludedAccountNo"
                ' On failure, the lower and upper bounds (1 and 999999999) become the message
                ' parameters.
                If _AccountValidator.Validate(Value) = False Then
                    MsgID = CInt(_AccountValidator.InValidateMessage)
                    ReDim MsgParams(2)
                    MsgParams(0) = _AccountValidator.LowerBound.ToString
                    MsgParams(1) = _AccountValidator.UpperBound.ToString
                End If

                ' Looks for another current row with the same account number. For value 4711 on a
                ' row with ID 12, the filter is "IncludedAccountNo= 4711 And ID<>12", and any
                ' match gives message 758 with the value. This only runs once the value has passed
                ' the integer validator.
                If MsgID = -1 Then
                    'Check Duplicate Entry
                    Using v As New DataView(_Session.DataSet.tabIncludedAccounts, "IncludedAccountNo= " & Value & " And ID<>" & drCurrAcc.ID.ToString, "", DataViewRowState.CurrentRows)
                        If Not v Is Nothing AndAlso v.Count > 0 Then
                            MsgID = 758
                            ReDim MsgParams(1)
                            MsgParams(0) = Value
                        End If
                    End Using
                End If

            Case "SELVEVELObligoNr"
                ' An empty obligo number is valid. Any other value starts as error 720 and is
                ' cleared only when a check below succeeds.
                If Value.Trim.Length > 0 Then
                    MsgID = 720

                    Dim OblNr As Integer = -1
                    Try
                        OblNr = Convert.ToInt32(Value.Trim)

                        ' For example, "3" is valid only if exactly one current obligo row has
                        ' number 3, while "0" or "-2" is accepted. "abc" throws in Convert, the
                        ' exception is swallowed, and 720 remains.
                        If OblNr > 0 Then
                            Dim oView As DataView = New DataView(_Session.DataSet.tabSELVEVELObligos, "SELVEVELObligoNr=" & OblNr.ToString, "", DataViewRowState.CurrentRows)

                            If Not oView Is Nothing Then
                                If oView.Count = 1 Then
                                    MsgID = -1
                                End If
                            End If
                        Else
                            MsgID = -1 'Obligo wird dann in CSV gesucht!
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Case Else
                ' Reached for any column name not handled above, which includes every extra column
                ' visited by the row validation.
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")
        End Select


        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = MsgID
        Res.MsgParams = MsgParams
        Res.InvalidFieldName = FieldName
        Res.LogicObject = Me

        Return Res
    End Function

End Class
