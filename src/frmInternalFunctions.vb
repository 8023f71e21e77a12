' Provides a maintenance dialog over a converter object and its session. Its buttons show or
' export dataset schemas, empty session tables, reset debtor flags, import a semicolon-separated
' debtor list, mark open items as sent and switch a few settings. The converter passed to the
' constructor supplies the base dataset, messenger, licence, general settings and data path. Its
' session is read once at construction and supplies the session dataset; handlers that compare it
' with Nothing show message 765 instead of acting. Most edits to typed rows are committed at once
' with AcceptChanges, so they leave no pending changes behind.
Imports dekodiUniversal.Compare
Imports dekodiUniversal.Countries
Imports dekodiUniversal.FileTools
Imports dekodiUniversal.DateTime
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Text

''' <summary>
''' Holds no data of its own beyond the converter, its session and the event guard, and every action
''' works directly on their datasets.
''' </summary>
Friend Class frmInternalFunctions

    ''' <summary>
    ''' Set once in the constructor; every handler reaches the messenger, licence, settings and base
    ''' dataset through it.
    ''' </summary>
    Private _Converter As SELVEVEL.clsSELVEVELBase = Nothing
    ''' <summary>
    ''' Copied from the converter at construction, so a session created later is not seen by this
    ''' form; it may be Nothing.
    ''' </summary>
    Private _Session As SELVEVEL.clsSELVEVELSession = Nothing

    ''' <summary>
    ''' Re-entrancy guard for the licence check box. It is cleared while the handler sets the box
    ''' itself, so the CheckedChanged raised by that assignment does not toggle the licence flag a
    ''' second time. The ASP-mode handler also reads it.
    ''' </summary>
    Private _DoEvents As Boolean = True

    ''' <summary>
    ''' Standard constructor - prepares instances of form
    ''' </summary>
    Friend Sub New(value As SELVEVEL.clsSELVEVELBase)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.TopLevel = True
        ' The form is made a top-level window and is positioned at screen centre when it is
        ' created.
        Me.CenterToScreen()

        ' represents an converter object
        _Converter = value

        ' represents a session object
        _Session = _Converter.Session

    End Sub

    ''' <summary>
    ''' Show the base datatable as table search result
    ''' </summary>
    Private Sub ButtonShowBaseDataSet_Click(sender As Object, e As EventArgs) Handles ButtonShowBaseDataSet.Click

        ' ShowDialog blocks until the viewer closes. A form shown with ShowDialog is not disposed
        ' on closing, so Close and Dispose release it afterwards.
        Dim _Form = New SELVEVEL.frmInternalTables(Me._Converter.DataSet)
        _Form.ShowDialog()
        _Form.Close()
        _Form.Dispose()

    End Sub

    ''' <summary>
    ''' Show the session datatable as table search result
    ''' </summary>
    Private Sub ButtonShowSessionDataset_Click(sender As Object, e As EventArgs) Handles ButtonShowSessionDataset.Click

        ' Without a session the code falls through to message 765.
        If _Session IsNot Nothing Then

            Dim _Form = New SELVEVEL.frmInternalTables(Me._Session.DataSet)
            _Form.ShowDialog()
            _Form.Close()
            _Form.Dispose()

            ' Leaves before the message below, which is meant only for the no-session case.
            Exit Sub

        End If

        _Converter.Messenger.Message(765).Show()

    End Sub

    ''' <summary>
    ''' Write the schema of the base dataset to a file the user picks
    ''' </summary>
    Private Sub ButtonExportBaseDataSetSchema_Click(sender As Object, e As EventArgs) Handles ButtonExportBaseDataSetSchema.Click

        ' Unlike the session variant, the base dataset is passed on without a check.
        ExportDataSetSchema(Me._Converter.DataSet)

    End Sub

    ''' <summary>
    ''' Write the schema of the session dataset to a file the user picks
    ''' </summary>
    Private Sub ButtonExportSessionDataset_Click(sender As Object, e As EventArgs) Handles ButtonExportSessionDataset.Click

        ' Without a session there is no schema to write, and message 765 is shown instead.
        If _Session IsNot Nothing Then

            ExportDataSetSchema(Me._Session.DataSet)

            Exit Sub

        End If

        _Converter.Messenger.Message(765).Show()

    End Sub

    ''' <summary>
    ''' Ask for the schema file and write it
    ''' </summary>
    Private Sub ExportDataSetSchema(Data As DataSet)

        ' Using disposes the dialog whether or not the user confirms.
        Using _save As New SaveFileDialog()

            _save.Filter = "XML-Schema (*.xsd)|*.xsd|Alle Dateien (*.*)|*.*"
            ' Proposes the dataset's own name as the file name, e.g. a DataSetName of Base gives
            ' Base.xsd. The first filter entry lists only .xsd files.
            _save.FileName = Data.DataSetName & ".xsd"

            ' Cancelling writes nothing and shows no message.
            If _save.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                WriteDataSetSchema(Data, _save.FileName)
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Write the schema (tables, columns, keys) of a dataset as XSD file
    ''' </summary>
    Friend Sub WriteDataSetSchema(Data As DataSet, FileName As String)

        ' WriteXmlSchema writes only the structure, no rows. An IO error propagates to the caller
        ' before the confirmation is shown.
        Data.WriteXmlSchema(FileName)
        ' Message 858 receives the written path as its argument.
        _Converter.Messenger.Message(858).Show(FileName)

    End Sub

    ''' <summary>
    ''' Truncate all data related to a specific mandate
    ''' </summary>
    Private Sub ButtonDeleteWithoutSettings_Click(sender As Object, e As EventArgs) Handles ButtonDeleteWithoutSettings.Click

        ' All tables cleared below belong to the session dataset, so a session is required.
        If _Session Is Nothing Then
            _Converter.Messenger.Message(765).Show()
            Exit Sub
        End If

        ' get verification
        If _Converter.Messenger.Message(26).Show() = MsgBoxResult.Yes Then

            ' Only the listed session tables are emptied; other session tables and the converter's
            ' base dataset keep their rows.
            With _Session.DataSet

                ' truncate tables
                .tabDFBOPsShadow.Clear()
                .tabDFBOPs.Clear()
                .tabSELVEVELDebtors.Clear()
                .tabDFBOPsSended.Clear()
                .tabOPExportBalanceHeaders.Clear()
                .tabSELVEVELObligoSums.Clear()
                .tabDatevBookings.Clear()
                .tabDatevOP.Clear()
                .tabNotSellableDatevOPs.Clear()
                .tabNotSellableDatevDebtors.Clear()
                .tabAddisonOP.Clear()
                .tabNotSellableAddisonOps.Clear()
                .tabNotSellableAddisonDebtors.Clear()
                ' Clear removes rows outright. AcceptChanges on the whole session dataset then
                ' marks every remaining row in every session table as unchanged, not just the
                ' cleared tables.
                .AcceptChanges()

            End With

            ' show result
            _Converter.Messenger.Message(777).Show()

        End If

    End Sub

    ''' <summary>
    ''' Finally close that thing
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' proceed
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        ' close
        Me.Close()

    End Sub

    ''' <summary>
    ''' Copies the current licence, clipboard-debug and ASP-start settings into the check boxes and
    ''' shows the data path once the form is visible.
    ''' </summary>
    Private Sub frmInternalFunctions_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Me.chkIgnoreLicence.Checked = _Converter.Licence.IsToIgnore

        ' The clipboard option belongs to the session's reader, so without a session its box keeps
        ' its designer value.
        If _Session IsNot Nothing Then
            Me.CheckBoxDebugDatevCalls.Checked = _Session.Datev.DatevReader.DatevCallsToClipboard
        End If

        If _Converter IsNot Nothing Then
            Me.chkActivateASPModeFromStart.Checked =
                Me._Converter.GeneralSettings.GeneralSettingsRow.ActivateASPModeFromStart
        End If

        Me.LabelDatebasePath.Text = _Converter.DataPath

    End Sub

    ''' <summary>
    ''' Flips the licence flag rather than copying Checked, then writes the flag back to the box.
    ''' The guard suppresses the nested CheckedChanged that this write raises, which would otherwise
    ''' flip the flag again.
    ''' </summary>
    Private Sub chkIgnoreLicence_CheckedChanged(sender As Object, e As EventArgs) Handles chkIgnoreLicence.CheckedChanged

        If _DoEvents Then

            _DoEvents = False
            _Converter.Licence.IsToIgnore = Not _Converter.Licence.IsToIgnore

            ' Re-syncs the box with the flag, so the box shows the flag's actual state.
            Me.chkIgnoreLicence.Checked = _Converter.Licence.IsToIgnore
            _DoEvents = True


        End If

    End Sub

    ''' <summary>
    ''' Copies the box state into the general settings row and commits it at once.
    ''' </summary>
    Private Sub chkActivateASPModeFromStart_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkActivateASPModeFromStart.CheckedChanged

        If _DoEvents Then

            With Me._Converter.GeneralSettings.GeneralSettingsRow
                .ActivateASPModeFromStart = Me.chkActivateASPModeFromStart.Checked
                ' Leaves the settings row in Unchanged state with the new value.
                .AcceptChanges()
            End With

        End If

    End Sub

    ''' <summary>
    ''' Set all SELVEVELDebtorsRows to reworked
    ''' </summary>
    Private Sub ButtonSetAllReworked_Click(sender As Object, e As EventArgs) Handles ButtonSetAllReworked.Click

        ' Each row is committed on its own, so no debtor row stays in Modified state.
        For Each _row In _Session.DataSet.tabSELVEVELDebtors
            _row.Reworked = True
            _row.AcceptChanges()
        Next

    End Sub

    ''' <summary>
    ''' Marks debtors that were never exported as exported now. A LastExportDate equal to the
    ''' default Date value identifies such rows.
    ''' </summary>
    Private Sub ButtonSetSELVEVELDebtorsSended_Click(sender As Object, e As EventArgs) Handles ButtonSetSELVEVELDebtorsSended.Click

        ' Never assigned, so it keeps Date's default value and serves as the comparison marker.
        Dim _valueBirthDate As Date

        For Each _row In _Session.DataSet.tabSELVEVELDebtors

            If _row.LastExportDate = _valueBirthDate Then

                With _row
                    ' Matching rows get the current time and IsNew, and their description and most
                    ' change flags are cleared. SELVEVELObligoNrChanged and UstIdentNoChanged are
                    ' left as they are.
                    .LastExportDate = Now()
                    .Reworked = False
                    .IsChanged = False
                    .IsNew = True
                    .LandChanged = False
                    .LimitWunschChanged = False
                    .Name2Changed = False
                    .NameChanged = False
                    .NettoTageChanged = False
                    .OrtChanged = False
                    .PLZChanged = False
                    .StrasseChanged = False
                    .Description = ""
                    .AcceptChanges()
                End With

            End If

        Next

    End Sub

    ''' <summary>
    ''' Asks repeatedly until the input is empty, or is a whole number at least equal to the count
    ''' of rows in tabMandateList. Example with 5 rows: entering 3 or abc shows message 775 with 5
    ''' and asks again, while entering 7 stores 7 in MaximumAttempts and shows message 776 with 7.
    ''' </summary>
    Private Sub ButtonChangeMaximumMandates_Click(sender As Object, e As EventArgs) _
        Handles ButtonChangeMaximumMandates.Click

        Dim _maxEntries As Integer = _Converter.DataSet.tabMandateList.Count
        Dim _ok As Boolean = False
        Dim _input As String

        While Not _ok

            ' Assumed valid until a check below fails, so an empty input ends the loop without any
            ' change.
            _ok = True
            ' InputBox returns an empty string when cancelled, which the length check below treats
            ' like an empty entry.
            _input = InputBox("Neue Höchstzahl Mandanten eingeben", "", "")

            If _input.Trim.Length > 0 Then

                Dim _number As Integer = 0

                If Not Integer.TryParse(_input, _number) Then

                    _Converter.Messenger.Message(775).Show(_maxEntries.ToString)
                    _ok = False

                ElseIf _number < _maxEntries Then

                    _Converter.Messenger.Message(775).Show(_maxEntries.ToString)
                    _ok = False

                Else

                    With _Converter.GeneralSettings.GeneralSettingsRow
                        .MaximumAttempts = _number
                        .AcceptChanges()
                    End With

                    _Converter.Messenger.Message(776).Show(_number.ToString)

                End If

            End If

        End While


    End Sub

    ''' <summary>
    ''' Without a session the change of the box is not stored anywhere.
    ''' </summary>
    Private Sub CheckBoxDebugDatevCalls_CheckedChanged(sender As Object, e As EventArgs) _
        Handles CheckBoxDebugDatevCalls.CheckedChanged

        If _Session IsNot Nothing Then _Session.Datev.DatevReader.DatevCallsToClipboard = CheckBoxDebugDatevCalls.Checked

    End Sub

    ''' <summary>
    ''' Replaces the session's debtor list with the rows of a chosen semicolon-separated file. It
    ''' then overwrites each imported debtor's address data from tabDatevDebtors rows with the same
    ''' KtoNr. On any exception the file is closed, the previous debtor rows are put back and the
    ''' exception is rethrown.
    ''' </summary>
    Private Sub ButtonReadSELVEVELDebtors_Click(sender As Object, e As EventArgs) Handles ButtonReadSELVEVELDebtors.Click

        Dim _fileName As String = ""
        Dim _opn As OpenFileDialog = New System.Windows.Forms.OpenFileDialog()

        _opn.Multiselect = False

        ' open file dialog
        If _opn.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            _fileName = _opn.FileName

            Dim _columns(0) As String
            Dim _SELVEVELDebtorsTextfile As TextFieldParser = Nothing
            ' The file is read as Windows-1252 text.
            Dim _encoding As Encoding = System.Text.Encoding.GetEncoding(1252)
            Dim _debtorsRow As dtsSELVEVELSession.tabSELVEVELDebtorsRow
            Dim _previousDebtors As DataTable = Nothing
            Dim _valueBirthDate As Date

            Try

                ' Einlesen 
                ' SELVEVEL Nummer; DebitorenKtoNr; Name1; Name2; Strasse; PLZ; Ort; Land; Limit; ; ; ; ; Netto; USt.ID-Nr

                Dim _SELVEVELObligoNr As Integer
                Dim _KtoNr As Integer

                ' delete all debtors
                _previousDebtors = _Session.DataSet.tabSELVEVELDebtors.Copy()
                ' The copy taken just before is the backup used by the catch block. Clearing and
                ' accepting here starts the table empty with no pending deletions.
                _Session.DataSet.tabSELVEVELDebtors.Clear()
                _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

                _SELVEVELDebtorsTextfile = New TextFieldParser(_fileName, _encoding)
                ' Quoted fields may contain the semicolon delimiter.
                _SELVEVELDebtorsTextfile.HasFieldsEnclosedInQuotes = True
                _columns(0) = ";"
                _SELVEVELDebtorsTextfile.Delimiters = _columns

                ' delete first line
                _SELVEVELDebtorsTextfile.ReadFields()

                ' Each record needs at least 15 fields. Fields 0, 1, 8 and 13 go through
                ' Convert.ToInt32, which throws on empty or non-numeric text, and any such failure
                ' leads to the restore in the catch block.
                While Not _SELVEVELDebtorsTextfile.EndOfData

                    ' read line
                    Dim _currentLine As String() = _SELVEVELDebtorsTextfile.ReadFields()

                    ' convert to integers
                    _SELVEVELObligoNr = Convert.ToInt32(_currentLine(0))
                    _KtoNr = Convert.ToInt32(_currentLine(1))

                    ' add new row
                    _debtorsRow = _Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow

                    With _debtorsRow

                        ' Fields map by position as listed in the header comment above. All change
                        ' flags start cleared, and KeepInView is set.
                        .SELVEVELObligoNr = _SELVEVELObligoNr
                        .KtoNr = _KtoNr
                        .Name = _currentLine(2).Trim
                        .Name2 = _currentLine(3).Trim
                        .Strasse = _currentLine(4).Trim
                        .PLZ = _currentLine(5).Trim
                        .Ort = _currentLine(6).Trim
                        .Land = _currentLine(7).Trim
                        ' The file's limit is scaled by 1000, e.g. a field value of 25 gives a
                        ' LimitWunsch of 25000. Fields 9 to 12 are not read.
                        .LimitWunsch = Convert.ToInt32(_currentLine(8)) * 1000
                        .NettoTage = Convert.ToInt32(_currentLine(13))
                        .UStIdentNo = _currentLine(14).Trim
                        ' -----------------------------------------------------------------------------------------
                        .LastExportDate = Now()
                        ' -----------------------------------------------------------------------------------------
                        .Description = ""
                        ' -----------------------------------------------------------------------------------------
                        .Reworked = False
                        .IsNew = False
                        .IsChanged = False
                        ' -----------------------------------------------------------------------------------------
                        .SELVEVELObligoNrChanged = False
                        .NameChanged = False
                        .Name2Changed = False
                        .StrasseChanged = False
                        .PLZChanged = False
                        .OrtChanged = False
                        .LandChanged = False
                        .UstIdentNoChanged = False
                        .NettoTageChanged = False
                        .LimitWunschChanged = False
                        ' -----------------------------------------------------------------------------------------
                        .KeepInView = True
                        ' -----------------------------------------------------------------------------------------

                        _Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(_debtorsRow)
                        ' Committed right after it is added, so each imported row is in Unchanged
                        ' state.
                        .AcceptChanges()

                    End With

                End While

                ' Closed here on success; the catch block closes it on failure.
                _SELVEVELDebtorsTextfile.Close()
                _SELVEVELDebtorsTextfile.Dispose()

                ' start read datev debtors
                ' initialize country converter in dekodi
                Dim _Countries = New dekodiUniversal.Countries.Countries()

                ' Second pass over every imported debtor. Rows in tabDatevDebtors with the same
                ' KtoNr overwrite the name, street, city, postal code, country and possibly the
                ' VAT id; Name2 is kept from the file. When several rows match, the last one
                ' processed wins.
                For Each _row In _Session.DataSet.tabSELVEVELDebtors

                    ' read datev debtor
                    ' open view
                    Dim _view = New DataView(_Session.DataSet.tabDatevDebtors, "KtoNr=" & _row.KtoNr.ToString, "",
                                             DataViewRowState.CurrentRows)

                    Using (_view)

                        ' With no match the values read from the file stay unchanged.
                        If _view.Count > 0 Then

                            For Each _row2View In _view

                                Dim _row2 = CType(DirectCast(_row2View, DataRowView).Row, dtsSELVEVELSession.tabDatevDebtorsRow)

                                With _row

                                    .Name = _row2.Name.Trim
                                    ' Names and streets are cut to 30 characters.
                                    If .Name.Length > 30 Then .Name = .Name.Substring(0, 30)

                                    .Strasse = _row2.Strasse.Trim
                                    If .Strasse.Length > 30 Then .Strasse = .Strasse.Substring(0, 30)

                                    .Ort = _row2.Ort.Trim
                                    .PLZ = _row2.PLZ.Trim

                                    ' try to parse to integer
                                    Dim _plz_notparsed As Boolean = True
                                    Dim _plzValue As Integer = -1

                                    ' A postal code is kept only if it parses as an integer no
                                    ' greater than 99999. For example, 80331 stays in PLZ, but
                                    ' A-1010 or 123456 fails; then PLZ A-1010 with Ort Town
                                    ' becomes Ort "A-1010 Town" with an empty PLZ, cut to 30
                                    ' characters.
                                    If Integer.TryParse(_row2.PLZ, _plzValue) Then

                                        If _plzValue <= 99999 Then _plz_notparsed = False

                                    End If

                                    ' no success - move plz content to ort field and vice versa
                                    If _plz_notparsed Then

                                        .Ort = _row2.PLZ.Trim & " " & _row2.Ort.Trim
                                        .PLZ = ""

                                        If .Ort.Length > 30 Then .Ort = .Ort.Substring(0, 30)

                                    End If

                                    .Land = _row2.NationalKZ.Trim

                                    ' A country of D or DE is stored as empty. After that, the VAT
                                    ' id is replaced only when both EGLand and EGUStID are
                                    ' non-blank, e.g. DE and 123 give DE123; otherwise the id from
                                    ' the file stays.
                                    If .Land = "D" Or .Land = "DE" Then .Land = ""

                                    ' USt.Ident
                                    If _row2.EGLand.Trim.Length > 0 And _row2.EGUStID.Trim.Length > 0 _
                                            Then .UStIdentNo = _row2.EGLand.Trim & _row2.EGUStID

                                    ' ---------------------------------------------------------------------------------------------------------------------
                                    .LastExportDate = _valueBirthDate
                                    ' LastExportDate is first set to the default Date here and
                                    ' then overwritten with Now() further down, so the row ends up
                                    ' with the current time.
                                    .Description = ""
                                    ' ---------------------------------------------------------------------------------------------------------------------
                                    .Reworked = False
                                    .IsNew = False
                                    .IsChanged = False
                                    ' ---------------------------------------------------------------------------------------------------------------------
                                    .SELVEVELObligoNrChanged = False
                                    .NameChanged = False
                                    .Name2Changed = False
                                    .StrasseChanged = False
                                    .OrtChanged = False
                                    .PLZChanged = False
                                    .LandChanged = False
                                    .UstIdentNoChanged = False
                                    .NettoTageChanged = False
                                    .LimitWunschChanged = False
                                    ' ---------------------------------------------------------------------------------------------------------------------
                                    .LastExportDate = Now()
                                    ' ---------------------------------------------------------------------------------------------------------------------

                                    .AcceptChanges()

                                End With

                            Next

                        End If

                    End Using

                Next

                ' Reached only when both passes finish without an exception.
                MsgBox("Debitorenliste von SELVEVEL wurde erfolgreich eingelesen.", MsgBoxStyle.OkOnly)

            Catch ex As Exception

                ' The parser is Nothing if the failure happened before it was created.
                If _SELVEVELDebtorsTextfile IsNot Nothing Then

                    _SELVEVELDebtorsTextfile.Close()
                    _SELVEVELDebtorsTextfile.Dispose()

                End If

                ' The debtors as they were before the import are put back.
                If _previousDebtors IsNot Nothing Then
                    _Session.DataSet.tabSELVEVELDebtors.Clear()
                    ' Clear drops any rows added during the failed import, then Merge refills the
                    ' table from the backup copy.
                    _Session.DataSet.tabSELVEVELDebtors.Merge(_previousDebtors)
                End If

                ' Rethrows so the caller sees the failure; no success message is shown.
                Throw ex

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds tabDFBOPsSended so that every row of tabDatevOP is recorded as sent. Each entry
    ''' gets the current time, CanBeDeleted False and the description Manueller Aussschluß. A row is
    ''' added only if no entry with the same OPKtoNr, RgDate and RGNr exists yet, so duplicates
    ''' within tabDatevOP yield a single entry.
    ''' </summary>
    Private Sub ButtonSetAllToSended_Click(sender As Object, e As EventArgs) Handles ButtonSetAllToSended.Click

        ' delete old entries
        _Session.DataSet.tabDFBOPsSended.Clear()

        ' add op rows from datev that has no representation in selvevel table
        For Each _row In _Session.DataSet.tabDatevOP

            ' open view
            Dim _view = New DataView(_Session.DataSet.tabDFBOPsSended,
                                     "DebitorenKontoNr=" & _row.OPKtoNr.ToString & " AND " &
                                     "Beleg_Datum=" & SqlDate(_row.RgDate, False) & " AND " &
                                     "Beleg_Nr_Original='" & Replace(_row.RGNr, "'", "''") & "'", "", DataViewRowState.CurrentRows)

            ' In the filter, single quotes in RGNr are doubled so that the number stays one string
            ' literal, e.g. O'1 becomes 'O''1'.
            Using _view

                If _view.Count = 0 Then

                    ' does not exists, than add new row
                    Dim _newSELVEVELSendedrow = _Session.DataSet.tabDFBOPsSended.NewtabDFBOPsSendedRow

                    With _newSELVEVELSendedrow

                        .DebitorenKontoNr = _row.OPKtoNr
                        .SELVEVELExportDate = Now()
                        .Beleg_Datum = _row.RgDate
                        .Beleg_Nr_Original = _row.RGNr
                        .CanBeDeleted = False
                        .Description = "Manueller Aussschluß"

                        _Session.DataSet.tabDFBOPsSended.AddtabDFBOPsSendedRow(_newSELVEVELSendedrow)
                        ' Committed at once, so each new entry is in Unchanged state.
                        _newSELVEVELSendedrow.AcceptChanges()

                    End With

                End If
            End Using

        Next

        ' Shown after every row of tabDatevOP has been checked.
        MsgBox("Fertig!", MsgBoxStyle.OkOnly)

    End Sub

    ''' <summary>
    ''' Delegates the rebuild of the debtor flags to the session's debtor object, then confirms.
    ''' </summary>
    Private Sub ButtonRebuildSELVEVELDebtors_Click(sender As Object, e As EventArgs) Handles ButtonRebuildSELVEVELDebtors.Click

        _Session.SELVEVEL.SELVEVELDebtors.RebuildSELVEVELDebtorsStatus()
        MsgBox("Flags der Debitoren wurden wieder hergestellt!", MsgBoxStyle.OkOnly)

    End Sub

    ''' <summary>
    ''' Deletes every debtor whose KtoNr equals a KnockAccountNo in tabKnockAccounts.
    ''' </summary>
    Private Sub ButtonClearOffSELVEVELDebtors_Click(sender As Object, e As EventArgs) Handles ButtonClearOffSELVEVELDebtors.Click

        For Each _row In _Session.DataSet.tabKnockAccounts

            ' open view
            Dim _view = New DataView(_Session.DataSet.tabSELVEVELDebtors, "KtoNr=" & _row.KnockAccountNo.ToString, "",
                                     DataViewRowState.CurrentRows)

            Using _view

                For Each _dViewRows In _view

                    ' get datarow
                    Dim _dRow = DirectCast(_dViewRows, DataRowView).Row

                    ' delete
                    _dRow.Delete()

                Next

            End Using

        Next

        ' Delete inside the loop only marks rows as deleted. This single AcceptChanges removes
        ' them from the table for good.
        _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()
        MsgBox("Alle SELVEVEL-Einträge mit Kontenausschluss wurden entfernt.", MsgBoxStyle.OkOnly)

    End Sub

    ''' <summary>
    ''' Calls XMLUnlock on the converter, then reports message 780.
    ''' </summary>
    Private Sub ButtonUnlockXMLFiles_Click(sender As Object, e As EventArgs) Handles ButtonUnlockXMLFiles.Click

        _Converter.XMLUnlock()
        _Converter.Messenger.Message(780).Show()

    End Sub

End Class
