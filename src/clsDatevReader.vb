''' <summary>
''' Runs a Datev import. After user confirmation it empties the export folder and runs krexport.exe
''' for open items. If enabled, it runs krexport.exe a second time for debtor master data. It then
''' parses the semicolon CSV output into the session's tabDatevOP and tabDatevDebtors tables. Read
''' drives the whole sequence: it builds command lines from the mandate settings row, checks that
''' each expected file exists, then hands each file to a reader. Each reader filters rows to the
''' configured debtor account range and maps columns through a row builder. Validate reports
''' separately whether mandate settings, Datev settings and obligos are in place, and the nested
''' exception types tell callers why a read stopped.
''' </summary>
Friend Class clsDatevReader

    Private _Datev As clsDatev = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing
    ''' <summary>
    ''' The session comes from the Datev object's Parent and the messenger from the session's
    ''' Parent, so this order of assignments is required and Datev must already be attached to a
    ''' session that has a parent.
    ''' </summary>
    Friend Sub New(Datev As clsDatev)
        _Datev = Datev
        _Session = _Datev.Parent
        _Messenger = _Session.Parent.Messenger
    End Sub

    ''' <summary>
    ''' When True, Read clears the clipboard and then copies each krexport command line onto it,
    ''' where it can be inspected; DatevCallsToClipboard is the property that switches it.
    ''' </summary>
    Private _DebugDatevCalls As Boolean = False
    Friend Property DatevCallsToClipboard As Boolean
        Set(value As Boolean)
            _DebugDatevCalls = value
        End Set
        Get
            Return _DebugDatevCalls
        End Get
    End Property

    ''' <summary>
    ''' Runs three checks in order: mandate settings, then Datev settings, then whether any obligos
    ''' exist. Both nested validations run at Import level. MessageID stays -1 when all pass,
    ''' otherwise it carries 767, 766 or 781 for the first check that failed.
    ''' </summary>
    Friend Function Validate(ByVal Levels As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim ret As New clsSELVEVELBase.ValidateResult
        ret.MessageID = -1
        ret.MsgParams = New String() {}
        ret.InvalidFieldName = ""
        ret.LogicObject = Me

        ' Once a check fails, ok stays False and the later checks are skipped, so only the first
        ' failure's message id is reported.
        Dim ok As Boolean = True

        If _Session.MandateSettings.Validate(clsSELVEVELBase.ValdiationLevels.Import).MessageID <> -1 Then
            ret.MessageID = 767
            ok = False
        End If

        If ok AndAlso _Datev.DatevSettings.Validate(clsSELVEVELBase.ValdiationLevels.Import).MessageID <> -1 Then
            ret.MessageID = 766
            ok = False
        End If

        If ok AndAlso Not _Session.SELVEVEL.SELVEVELObligos.HasObligos Then
            ret.MessageID = 781 'Es können keine SELVEVEL-Debitoren bzw. Datev-OPs importiert werden, da keine SELVEVEL-Aktivitäten existieren.
            ok = False
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Entry point of the import. The order matters: confirmation, folder purge, session clear, OP
    ''' export, optional debtor export, then parsing. Any exception on the way leaves LastImportDate
    ''' and LastImportStatus on the settings row untouched.
    ''' </summary>
    Friend Sub Read()
        Dim DatevOpFileName As String = ""
        Dim DatevDebKredFileName As String = ""
        Dim DatevFolder As String = ""
        DatevFolder = _Datev.DatevSettings.MandateSettingsRow.DatevExportFolder
        ' Drops one trailing slash or backslash so the appended names get a single separator. For
        ' example, C:\Exp\ becomes C:\Exp, giving C:\Exp\OPExport.csv.
        If DatevFolder.EndsWith("\") Or DatevFolder.EndsWith("/") Then
            DatevFolder = DatevFolder.Substring(0, DatevFolder.Length - 1)
        End If
        DatevOpFileName = DatevFolder & "\OPExport.csv"
        DatevDebKredFileName = DatevFolder & "\DebKredExport.csv"

        Dim Debugging As Boolean = False

        ' Message 14 must be answered Yes. Any other result throws ReadAbortedByUserException
        ' before anything is deleted or cleared.
        If _Messenger.Message(14).Show <> MsgBoxResult.Yes Then
            Throw New ReadAbortedByUserException
        End If

        ' Every file directly in the export folder is removed first, so an OPExport.csv or
        ' DebKredExport.csv found after the exporter runs must have been written by this run.
        If Not Debugging Then
            'Delete existing DatevFiles
            For Each DatevFile As String In IO.Directory.GetFiles(_Datev.DatevSettings.MandateSettingsRow.DatevExportFolder)
                IO.File.Delete(DatevFile)
            Next
        End If

        ' Import-level session data is cleared here so the readers below fill empty tables instead
        ' of appending to a previous import.
        _Session.Clear(clsSELVEVELBase.ClearLevels.Import)
        If _DebugDatevCalls Then
            ' Clearing first lets the debtor call further down append its text after the OP call.
            My.Computer.Clipboard.Clear()
        End If

        '-----------------------
        'Call Datev-Exportprogram: OP
        '-----------------------
        Dim CommandLine As String = _Datev.DatevSettings.MandateSettingsRow.DatevProgFolder &
                    "\krexport.exe -Berater:" & _Datev.DatevSettings.MandateSettingsRow.DatevBeraterNo.ToString.Trim &
                    " -Mandant:" & _Datev.DatevSettings.MandateSettingsRow.MandateNo.ToString.Trim &
                    " -WjBeginn:" & Format(_Datev.DatevSettings.MandateSettingsRow.CurrentYear, "0000") &
                    Format(_Datev.DatevSettings.MandateSettingsRow.FinancialYearBeginMonth, "00") &
                    Format(_Datev.DatevSettings.MandateSettingsRow.FinancialYearBeginDay, "00") &
                    " -DatenkategorieId:" & _Datev.DatevSettings.MandateSettingsRow.DatevOPDataCategoryID &
                    " ""-Format:Offene Posten""" &
                    " -Formatversion:" & _Datev.DatevSettings.MandateSettingsRow.DatevOPDataFormatVersion &
                    " ""-Zieldatenpfad:" & DatevFolder & """" &
                    " ""-Zieldatei:OPExport.csv""" &
                    " -ExportZusammenfassen:Ja" &
                    " -KontoVon:" & _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleStart.ToString &
                    " -KontoBis:" & _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleEnd.ToString &
                    " -Raffung:Nein"

        ' The OP command passes the financial-year start as eight digits: a four-digit year, a
        ' two-digit month and a two-digit day, so month 4 and day 1 end in 0401. KontoVon and
        ' KontoBis limit the export to the debtor circle. The data path is appended only when
        ' configured and is quoted so paths with spaces survive.
        Dim DatevDataPath As String = _Datev.DatevSettings.MandateSettingsRow.DatevDataPath.Trim
        If DatevDataPath.Length > 0 Then
            CommandLine &= " ""-Datenpfad:" & DatevDataPath & """"
        End If

        CommandLine &= " -SprachId:de-DE"
        If _DebugDatevCalls Then
            My.Computer.Clipboard.SetText("Aufruf OP-Export:" & vbCrLf & CommandLine)
        End If


        ' Shell starts krexport hidden and blocks until it exits or 300000 ms (five minutes) pass.
        ' Success is judged only by whether the expected file exists afterwards.
        If Not Debugging Then
            'Datev-Program
            Shell(CommandLine, AppWinStyle.Hide, True, 300000)
        End If

        If Not IO.File.Exists(DatevOpFileName) Then
            Throw New DatevOpFileNotGeneratedException
        End If

        '-----------------------
        'Call Datev-Exportprogram: Debitoren/Kreditoren
        '-----------------------
        '-----------------------
        If _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then

            ' Same tool, now for debtor master data. It differs in category id, format name and
            ' version, target file and ExportZusammenfassen:Nein, and it carries neither the
            ' Raffung nor the SprachId switch.
            Dim Commandline2 As String = _Datev.DatevSettings.MandateSettingsRow.DatevProgFolder &
                    "\krexport.exe -Berater:" & _Datev.DatevSettings.MandateSettingsRow.DatevBeraterNo.ToString.Trim &
                    " -Mandant:" & _Datev.DatevSettings.MandateSettingsRow.MandateNo.ToString.Trim &
                    " -WjBeginn:" & Format(_Datev.DatevSettings.MandateSettingsRow.CurrentYear, "0000") &
                    Format(_Datev.DatevSettings.MandateSettingsRow.FinancialYearBeginMonth, "00") &
                    Format(_Datev.DatevSettings.MandateSettingsRow.FinancialYearBeginDay, "00") &
                    " -DatenkategorieId:" & _Datev.DatevSettings.MandateSettingsRow.DatevDebtorsCategoryID &
                    " ""-Format:Debitoren/Kreditoren""" &
                    " -Formatversion:" & _Datev.DatevSettings.MandateSettingsRow.DatevDebtorsFormatVersion &
                    " ""-Zieldatenpfad:" & DatevFolder & """" &
                    " ""-Zieldatei:DebKredExport.csv""" &
                    " -ExportZusammenfassen:Nein" &
                    " -KontoVon:" & _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleStart.ToString &
                    " -KontoBis:" & _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleEnd.ToString

            If DatevDataPath.Length > 0 Then
                Commandline2 &= " ""-Datenpfad:" & DatevDataPath & """"
            End If

            ' Appends to the OP call already on the clipboard, separated by a blank line.
            If _DebugDatevCalls Then
                My.Computer.Clipboard.SetText(My.Computer.Clipboard.GetText & vbCrLf & vbCrLf & "Aufruf Debitoren-Export:" & vbCrLf & Commandline2)
            End If


            If Not Debugging Then
                'Datev-Program
                Shell(Commandline2, AppWinStyle.Hide, True, 300000)
            End If

            ' Both files are checked before any parsing starts, so a missing debtor file aborts
            ' before a single OP row is added.
            If Not IO.File.Exists(DatevDebKredFileName) Then
                Throw New DatevDebKredFileNotGeneratedException
            End If
        End If

        '-----------------------
        'Read OP-Export-Datei
        '-----------------------
        ReadDatevOPFile(DatevOpFileName)
        '-----------------------
        'Read Debitoren/Kreditoren-Export-Datei
        '-----------------------
        If _Datev.DatevSettings.MandateSettingsRow.UseDebtorExport Then
            ' The debtor file is parsed only under the same UseDebtorExport setting that produced
            ' it; otherwise tabDatevDebtors stays empty after the clear above.
            ReadDatevDebKredFile(DatevDebKredFileName)
        End If

        ' Reached only when both readers returned without exception; AcceptChanges then marks the
        ' updated settings row as unchanged in its table.
        _Datev.DatevSettings.MandateSettingsRow.LastImportDate = Now
        _Datev.DatevSettings.MandateSettingsRow.LastImportStatus = "Import erfolgreich abgeschlossen."
        _Datev.DatevSettings.MandateSettingsRow.AcceptChanges()
    End Sub


    ''' <summary>
    ''' Parses OPExport.csv (Windows-1252, semicolon-delimited, quoted fields) and adds one
    ''' tabDatevOP row per accepted line. A line is kept only if its document date in column 3
    ''' parses and is not before the factoring start date, and its account in column 0 lies inside
    ''' the debtor range, inclusive. Any other failure, including mapping errors from GetDatevOpRow,
    ''' aborts the file with a line number in the message. Rows added before the failure remain in
    ''' the table.
    ''' </summary>
    Private Sub ReadDatevOPFile(ByVal DatevOpFileName As String)

        Dim LineCount As Integer = 0
        Dim NoCircleStart As Integer = _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleStart
        Dim NoCircleEnd As Integer = _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleEnd
        Dim SELVEVELFactoringStartDate As Date = _Datev.Parent.MandateSettings.MandateSettingsRow.SELVEVELFactoringStartDate.Date

        ' Maps each Vorlauf key to a running number. CurrentInternalVorlaufNo is shared with
        ' GetDatevOpRow by reference and starts at -1, so the first key seen gets 0.
        Dim InternalVorlaufNos As New Dictionary(Of String, Integer)
        Dim CurrentInternalVorlaufNo As Integer = -1

        ' create the reader
        Dim MyReader As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Dim FileEncoding1252 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        Try
            MyReader = New Microsoft.VisualBasic.FileIO.TextFieldParser(DatevOpFileName, FileEncoding1252)
            MyReader.HasFieldsEnclosedInQuotes = True
            MyReader.Delimiters = New String() {";"}

            'Read header line (skip)
            MyReader.ReadFields()

            ' The header was consumed above, so LineCount counts data lines only.
            While Not MyReader.EndOfData
                Dim Fields As String()

                Fields = MyReader.ReadFields()
                LineCount += 1

                If Fields IsNot Nothing AndAlso Fields.Length > 0 Then
                    ' Exactly 90 fields are required. The exception is raised with an empty
                    ' message and rebuilt in the Catch below with file name and line.
                    If Fields.Length <> 90 Then
                        Throw New DatevCSVLineErrorException("")
                    End If
                    Dim AcceptLine As Boolean = True
                    Try
                        ' An unparseable date rejects the line rather than aborting the import.
                        If GetDatevOPDate(Fields(3)) < SELVEVELFactoringStartDate Then
                            AcceptLine = False
                        End If
                    Catch ex As Exception
                        AcceptLine = False
                    End Try

                    If AcceptLine = True Then
                        Dim OpKdNr As Integer = 0
                        Try
                            ' A non-numeric account stays 0 and therefore falls outside any range
                            ' whose start is above 0.
                            OpKdNr = Convert.ToInt32(Fields(0))
                        Catch ex As Exception
                        End Try
                        If OpKdNr < NoCircleStart Or OpKdNr > NoCircleEnd Then
                            AcceptLine = False
                        End If
                    End If

                    If AcceptLine = True Then
                        Dim NewRow As dtsSELVEVELSession.tabDatevOPRow
                        NewRow = GetDatevOpRow(Fields, InternalVorlaufNos, CurrentInternalVorlaufNo)
                        If NewRow IsNot Nothing Then
                            ' AcceptChanges right after adding leaves the row Unchanged rather
                            ' than Added in the DataSet.
                            _Session.DataSet.tabDatevOP.AddtabDatevOPRow(NewRow)
                            NewRow.AcceptChanges()

                        End If
                    End If
                End If
            End While
            MyReader.Close()
            MyReader.Dispose()
        Catch ex As Exception
            If MyReader IsNot Nothing Then
                ' Uses the parser's own position and, when a malformed line was recorded
                ' (ErrorLineNumber not -1), that line instead of the data-line count.
                LineCount = MyReader.LineNumber
                If MyReader.ErrorLineNumber >= 0 Then LineCount = MyReader.ErrorLineNumber
                MyReader.Close()
                MyReader.Dispose()
            End If
            ' A field-count error keeps its type with a readable message; everything else becomes
            ' an ApplicationException carrying line, message and stack trace.
            If TypeOf ex Is DatevCSVLineErrorException Then
                Dim Message As String = "Anzahl der Felder Datev-Op-Datei " & DatevOpFileName & ", Zeile " & LineCount.ToString & " enspricht nicht der erwarteten Länge."
                Throw New DatevCSVLineErrorException(Message)
            Else
                Throw New ApplicationException("OPExport.csv Zeile:" & LineCount.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Try
        InternalVorlaufNos.Clear()
    End Sub

    ''' <summary>
    ''' Builds a detached tabDatevOP row from one 90-field line; the caller adds it to the table.
    ''' Conversion failures throw and abort the whole file. CurrentInternalVorlaufNo is ByRef so
    ''' numbering continues across the lines of one file.
    ''' </summary>
    Private Function GetDatevOpRow(ByVal pColumns As String(), ByVal InternalVorlaufNos As Dictionary(Of String, Integer), ByRef CurrentInternalVorlaufNo As Integer) As dtsSELVEVELSession.tabDatevOPRow

        Dim dr As dtsSELVEVELSession.tabDatevOPRow

        dr = _Session.DataSet.tabDatevOP.NewtabDatevOPRow

        With dr
            .OPKtoNr = Convert.ToInt32(pColumns(0).Trim)        '2.1 	,,Konto
            '2.2 	Name (OP-Text) ,,,
            .RGNr = pColumns(2).Trim                            '2.3 	Belegfeld 1 	Rechnungsnummer 	,,
            .RgDate = GetDatevOPDate(pColumns(3))               '2.4 	Belegdatum 	Rechnungsdatum 	,,
            .Faelligkeit = GetDatevOPDate(pColumns(4).Trim)     '2.5 	Fälligkeit ,,,

            '2.6 (new) 	Umsatz_soll_inklusive_KÄM ,,,
            .UmsatzBasisW = 0
            '2.7	  (new)	Umsatz_haben_inklusive_KÄM	,,,
            Dim UmsatzS As Decimal = 0
            Dim UmsatzH As Decimal = 0
            ' Amounts convert implicitly from String to Decimal using the current culture; an
            ' empty cell leaves 0.
            If pColumns(5).Trim.Length > 0 Then UmsatzS = pColumns(5) 'Umsatz_soll_inklusive_KÄM
            If pColumns(6).Trim.Length > 0 Then UmsatzH = pColumns(6) 'Umsatz_haber_inklusive_KÄM

            ' Exactly one of debit and credit must be non-zero. Soll 100 with Haben empty gives
            ' UmsatzBasisW 100 and SollHaben S. Both zero, or both non-zero, throws.
            If UmsatzS = 0 And UmsatzH = 0 Then
                Throw New ApplicationException("Rechn-Nr. " & .RGNr & ": Weder Soll noch Habenbetrag vorhanden!")
            End If

            If UmsatzS <> 0 And UmsatzH <> 0 Then
                Throw New ApplicationException("Rechn-Nr. " & .RGNr & ": Sowohl Soll als auchh Habenbetrag vorhanden!")
            End If

            If UmsatzS <> 0 Then
                .UmsatzBasisW = UmsatzS
                .SollHaben = "S"
            Else
                .UmsatzBasisW = UmsatzH
                .SollHaben = "H"
            End If
            '2.8 	Soll-Haben-Kennzeichen 	,,,
            '2.9 	WKZ_Umsatz 	,,,
            '************
            ' Fremdwährung:
            '2.10 	Kurs 	,,,
            .EingegUmsatz = 0
            .EingegWaehr = "EUR"
            ' Only a non-zero value in column 10 sets EingegUmsatz, and only then may column 9
            ' replace the EUR default. A blank currency code still ends as EUR through the check
            ' below.
            If pColumns(10).Trim.Length > 0 _
                    AndAlso pColumns(10).Trim <> "0" Then
                .EingegUmsatz = Convert.ToDecimal(pColumns(10))
                If .EingegUmsatz <> 0 Then
                    If pColumns(9).Trim.Length > 0 Then .EingegWaehr = pColumns(9).Trim
                End If
            End If
            If .EingegWaehr.Trim.Length = 0 Then .EingegWaehr = "EUR"

            .GegenKto = 0
            ' A blank counter account leaves GegenKto at 0 instead of failing the conversion.
            If pColumns(12).Trim.Length > 0 Then .GegenKto = Convert.ToInt32(pColumns(12).Trim)  '2.11 	,,Gegenkonto
            '2.13 	Buchungstext ,,,
            Dim BuchText As String = ""
            BuchText = pColumns(18).Trim
            ' At most one leading and one trailing double quote are removed before the character
            ' remapping.
            If BuchText.StartsWith("""") Then BuchText = BuchText.Substring(1, BuchText.Length - 1)
            If BuchText.EndsWith("""") Then BuchText = BuchText.Substring(0, BuchText.Length - 1)
            .BuchText = ReplaceDatevAsciiMutation(BuchText)

            Dim DatevVorlKennzeichen As String = pColumns(20).Trim
            .BSNr = Convert.ToInt32(pColumns(21).Trim)
            ' The Vorlauf key is read by position: characters 0-1 give the month and 3-6 the year.
            ' The key therefore needs at least seven characters with a separator at index 2,
            ' otherwise Substring or the conversion throws.
            .VorlaufMonth = Convert.ToInt32(DatevVorlKennzeichen.Substring(0, 2))
            .VorlaufYear = Convert.ToInt32(DatevVorlKennzeichen.Substring(3, 4))

            '3.7 	Spalte 92 	"Wegen fehlenden Eindeutigkeit von MONAT/JAHR PLUS Buchungssatznummer 
            ' wird hier ein interner Vorlauf-Kennung als lfd Nr je MONAT/JAR einegegeben
            Dim InteralVorlaufNo As Integer = -1
            ' A KeyNotFoundException marks a new key, which gets the next running number. For
            ' example, keys K1, K2, K1 arriving in that order get 0, 1, 0; any other exception is
            ' rethrown.
            Try
                InteralVorlaufNo = InternalVorlaufNos(DatevVorlKennzeichen)
            Catch ex As Exception
                If TypeOf ex Is Collections.Generic.KeyNotFoundException Then
                    CurrentInternalVorlaufNo += 1
                    InternalVorlaufNos.Add(DatevVorlKennzeichen, CurrentInternalVorlaufNo)
                    InteralVorlaufNo = CurrentInternalVorlaufNo
                Else
                    Throw ex
                End If
            End Try

            If InteralVorlaufNo = -1 Then
                Throw New ApplicationException("Interne Vorlauf-Nr. für Datev-OP konnte nicht vergeben werden!")
            End If
            .VorlaufRunningNo = InteralVorlaufNo

        End With

        Return dr
    End Function

    ''' <summary>
    ''' Expects DDMMYYYY digits. A seven-character value has lost its leading zero, so one is
    ''' prepended: 1MMYYYY becomes 01MMYYYY, then 01.MM.YYYY, which Convert.ToDateTime parses under
    ''' the current culture. Shorter strings throw from Substring, and characters after the eighth
    ''' are ignored.
    ''' </summary>
    Private Function GetDatevOPDate(ByVal DatevDate As String) As Date
        DatevDate.Trim()
        If DatevDate.Length > 0 Then
            If DatevDate.Length = 7 Then DatevDate = "0" & DatevDate
            Return Convert.ToDateTime(DatevDate.Substring(0, 2) & "." & DatevDate.Substring(2, 2) & "." & DatevDate.Substring(4, 4))
        End If
    End Function

    ''' <summary>
    ''' Reads DebKredExport.csv line by line in Windows-1252 and splits on every semicolon with no
    ''' quote handling. Each line must therefore yield exactly 254 pieces, and a semicolon inside a
    ''' quoted value changes that count and aborts the file. Lines whose account in column 0 lies in
    ''' the debtor range become tabDatevDebtors rows via GetDatevDebtorRow.
    ''' </summary>
    Private Sub ReadDatevDebKredFile(ByVal DatevDebKredFileName As String)
        Dim Count As Integer = 0    'für Prüfung der Spaltenanzahl in CSV-Datei darf erst hochgezählt werden nachdem aktuelle Zeile kopiert wurde
        Dim NoCircleStart As Integer = _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleStart
        Dim NoCircleEnd As Integer = _Datev.DatevSettings.MandateSettingsRow.DebtorsNoCircleEnd
        Dim sr As IO.StreamReader = Nothing
        Dim FileEncoding1252 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)


        Try
            sr = New IO.StreamReader(DatevDebKredFileName, FileEncoding1252)

            'Read header line (skip)
            sr.ReadLine()

            While Not sr.EndOfStream
                ' Count is incremented after the line is read, so it equals the 1-based data-line
                ' number (header excluded) shown in the error message.
                Dim Columns As String() = sr.ReadLine.Split(Convert.ToChar(";"))
                Count += 1
                If Not Columns Is Nothing AndAlso Columns.Length > 0 Then
                    If Columns.Length <> 254 Then
                        Throw New DatevCSVLineErrorException("")
                    End If
                    Dim KtoNr As Integer = 0
                    Try
                        KtoNr = Convert.ToInt32(Columns(0))
                    Catch ex As Exception
                    End Try
                    ' The range check is inclusive at both ends, matching ReadDatevOPFile.
                    If KtoNr >= NoCircleStart And KtoNr <= NoCircleEnd Then
                        Dim dr As dtsSELVEVELSession.tabDatevDebtorsRow = _Session.DataSet.tabDatevDebtors.NewtabDatevDebtorsRow

                        ' The new row is filled in place, then added and accepted so it stays
                        ' Unchanged.
                        GetDatevDebtorRow(Columns, dr)
                        If Not dr Is Nothing Then  'When warningmessage no row is created.
                            _Session.DataSet.tabDatevDebtors.Rows.Add(dr)
                            dr.AcceptChanges()
                        End If
                    End If
                End If

            End While

            sr.Close()
            sr.Dispose()
        Catch ex As Exception
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If

            ' Field-count errors keep their type with file name and line; any other exception,
            ' such as a failed conversion in GetDatevDebtorRow, is wrapped in an
            ' ApplicationException.
            If TypeOf ex Is DatevCSVLineErrorException Then
                Dim Message As String = "Anzahl der Felder Datev-Kundenstamm-Datei " & DatevDebKredFileName & ", Zeile " & Count.ToString & " enspricht nicht der erwarteten Länge."
                Throw New DatevCSVLineErrorException(Message)
            Else
                Throw New ApplicationException("OPExport.csv Zeile:" & Count.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Copies selected columns into dr, where the index is the field number in the comments minus
    ''' one, so S 8 is pColumns(7). Since the raw split keeps quotes, every text field has its
    ''' double quotes and any semicolons removed.
    ''' </summary>
    Private Sub GetDatevDebtorRow(ByRef pColumns As String(), ByRef dr As dtsSELVEVELSession.tabDatevDebtorsRow)
        With dr
            'S 1 Konto-Nr
            .KtoNr = 0
            ' An unparseable account leaves KtoNr at 0.
            Try
                .KtoNr = Convert.ToInt32(pColumns(0))
            Catch ex As Exception

            End Try

            'S 8 Kurz-Bezeichnung
            .Kurzbezeichnung = Replace(pColumns(7).Trim, """", "")
            .Kurzbezeichnung = Replace(.Kurzbezeichnung, ";", "")

            'S 2 Name
            .Name = Replace(pColumns(1).Trim, """", "")
            .Name = Replace(.Name, ";", "")

            'S 9 EG-Land
            .EGLand = Replace(pColumns(8).Trim, """", "")
            .EGLand = Replace(.EGLand, ";", "")

            'S 10 EG-USt-ID
            .EGUStID = Replace(pColumns(9).Trim, """", "")
            .EGUStID = Replace(.EGUStID, ";", "")

            'S 16 Strasse
            .Strasse = Replace(pColumns(15).Trim, """", "")
            .Strasse = Replace(.Strasse, ";", "")

            'S 18 Plz
            .PLZ = Replace(pColumns(17).Trim, """", "")
            .PLZ = Replace(.PLZ, ";", "")

            'S 19 Ort
            .Ort = Replace(pColumns(18).Trim, """", "")
            .Ort = Replace(.Ort, ";", "")

            'S 20 Nationales KZ
            .NationalKZ = Replace(pColumns(19).Trim, """", "")
            .NationalKZ = Replace(.NationalKZ, ";", "")

            'S 99 Kundennummer
            .KundenNr = Replace(pColumns(98).Trim, """", "")
            .KundenNr = Replace(.KundenNr, ";", "")

            Dim ss As String

            'S 110 Debitor-Fälligkeit in Tagen
            ss = Replace(pColumns(109).Trim, """", "")
            ss = ss.Replace(";", "")

            ' There is no fallback here: an empty or non-numeric column 109 throws, and
            ' ReadDatevDebKredFile reports that as a failure of the whole file.
            .DebFaelligTage = Convert.ToInt32(ss)

            'S 102 Ansprechpartner beim Kunden
            .AnsprechpKunde = Replace(pColumns(101).Trim, """", "")
            .AnsprechpKunde = Replace(.AnsprechpKunde, ";", "")

            'S 137 Informations-Inhalt 1
            .InfoInhalt1 = Replace(pColumns(136).Trim, """", "")
            .InfoInhalt1 = Replace(.InfoInhalt1, ";", "")

            'S 138 Informations-Inhalt 2
            .InfoInhalt2 = Replace(pColumns(137).Trim, """", "")
            .InfoInhalt2 = Replace(.InfoInhalt2, ";", "")

            'S 139 Informations-Inhalt 3
            .InfoInhalt3 = Replace(pColumns(138).Trim, """", "")
            .InfoInhalt3 = Replace(.InfoInhalt3, ";", "")

            'S 140 Informations-Inhalt 4
            .InfoInhalt4 = Replace(pColumns(139).Trim, """", "")
            .InfoInhalt4 = Replace(.InfoInhalt4, ";", "")

            'S 141 Informations-Inhalt 5
            .InfoInhalt5 = Replace(pColumns(140).Trim, """", "")
            .InfoInhalt5 = Replace(.InfoInhalt5, ";", "")

            'S 142 Informations-Inhalt 6
            .InfoInhalt6 = Replace(pColumns(141).Trim, """", "")
            .InfoInhalt6 = Replace(.InfoInhalt6, ";", "")

            'S 143 Informations-Inhalt 7
            .InfoInhalt7 = Replace(pColumns(142).Trim, """", "")
            .InfoInhalt7 = Replace(.InfoInhalt7, ";", "")

            'S 144 Informations-Inhalt 8
            .InfoInhalt8 = Replace(pColumns(143).Trim, """", "")
            .InfoInhalt8 = Replace(.InfoInhalt8, ";", "")

            'S 145 Informations-Inhalt 9
            .InfoInhalt9 = Replace(pColumns(144).Trim, """", "")
            .InfoInhalt9 = Replace(.InfoInhalt9, ";", "")

            'S 146 Informations-Inhalt 10
            .InfoInhalt10 = Replace(pColumns(145).Trim, """", "")
            .InfoInhalt10 = Replace(.InfoInhalt10, ";", "")

            '               Felder in Datenbank "Integer" -> Decimalpoints must not be present
            'S 108 Kreditlimit
            .Kreditlimit = 0
            ' Dots are removed before the implicit conversion, so 1.500 becomes 1500. A blank
            ' value or "0" leaves the limit at 0.
            ss = pColumns(107).Trim
            If ss <> "0" AndAlso ss.Length > 0 Then
                ss = ss.Replace(".", "")
                .Kreditlimit = ss
            End If

        End With
    End Sub

    ''' <summary>
    ''' Walks the string one character at a time and replaces each character whose Asc code appears
    ''' in the Select with the euro sign, the section sign, a German umlaut or ß. Both 225 and 226
    ''' yield ß, and every other character passes through unchanged.
    ''' </summary>
    Private Function ReplaceDatevAsciiMutation(ByVal Input As String) As String
        Dim Ret As String = ""
        Dim sVal As String = ""
        For I As Integer = 0 To Input.Length - 1
            sVal = Input.Substring(I, 1)
            Select Case Asc(sVal)
                Case 254
                    sVal = "€"
                Case 21
                    sVal = "§"
                Case 225
                    sVal = "ß"
                Case 154
                    sVal = "Ü"
                Case 153
                    sVal = "Ö"
                Case 148
                    sVal = "ö"
                Case 142
                    sVal = "Ä"
                Case 132
                    sVal = "ä"
                Case 129
                    sVal = "ü"
                Case 226
                    sVal = "ß"
            End Select
            Ret &= sVal
        Next
        Return Ret
    End Function


    ''' <summary>
    ''' Thrown by Read when no OPExport.csv exists in the export folder after krexport has run or
    ''' timed out.
    ''' </summary>
    Friend Class DatevOpFileNotGeneratedException
        Inherits ApplicationException
    End Class
    ''' <summary>
    ''' Thrown by Read when UseDebtorExport is set and no DebKredExport.csv exists after the second
    ''' krexport call.
    ''' </summary>
    Friend Class DatevDebKredFileNotGeneratedException
        Inherits ApplicationException
    End Class
    ''' <summary>
    ''' Thrown when message 14 is not answered Yes; at that point no file has been deleted and the
    ''' session is not yet cleared.
    ''' </summary>
    Friend Class ReadAbortedByUserException
        Inherits ApplicationException
    End Class
    ''' <summary>
    ''' Raised first with an empty message on a field-count mismatch, then replaced by the file
    ''' readers with one naming the file and line.
    ''' </summary>
    Friend Class DatevCSVLineErrorException
        Inherits ApplicationException
        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
    End Class


End Class
