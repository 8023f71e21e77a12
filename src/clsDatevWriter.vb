' Writes an open-item balancing export as two fixed-block files, an ED data file and an EV control
' file, into the folder set in the mandate settings. WriteOpExportBalance is the entry point: it
' checks the obligos, marks the last export as failed, calls CreateDatevFiles and, on success,
' stamps the export header and the settings row. CreateDatevFiles removes old ED/EV files,
' advances the settlement number and writes ED before EV, because the EV record carries the count
' of 256-character blocks that ED produced. CreateEDBewegDat rebuilds the session table
' tabDatevBookings from tabOPExportBalance before encoding it, so that table's earlier contents
' are discarded.
Imports System.IO
Imports System.Text
Imports dekodiUniversal

''' <summary>
''' Keeps no export state of its own; the settings row, export headers and booking table it changes
''' belong to the owning clsDatev and its session.
''' </summary>
Friend Class clsDatevWriter

    ''' <summary>
    ''' Control bytes and marker letters that frame the export records; byte constants become single
    ''' characters through Chr when they are written.
    ''' </summary>
    Private Const cDtvEuro As Byte = 254
    Private Const cDtvAnwendungsNrFibu As Byte = 11
    Private Const cDtvAnwendungsNrStammdaten As Byte = 13
    Private Const cDtvVorlaufbegin As Byte = 29
    Private Const cDtvNeuerVorlauf As Byte = 24
    Private Const cDtvVersionsnummer As Byte = 49
    Private Const cDtvAnwendungsinfo As Byte = 32
    Private Const cDtvVersionsKennungFibu As Byte = 181
    Private Const cDtvVersionsKennungKonten As Byte = 182
    Private Const cDtvDelimiter As String = ","
    Private Const cDtvFeldEnde As Byte = 28
    Private Const cDtvSatzEnde As String = "y"
    Private Const cDtvDateiEnde As String = "z"
    Private Const cDtvBuSchlüssel As Byte = 108
    Private Const cDtvBeginnBeleg1 As Byte = 189
    Private Const cDtvBeginnBeleg2 As Byte = 190
    Private Const cDtvBeginnBuText As Byte = 30
    Private Const cDtvBeginnEUID As Byte = 186
    Private Const cDtvBeginnKost1 As Byte = 187
    Private Const cDtvBeginnKost2 As Byte = 188
    Private Const cDtvBeginnEUSteuersatz As String = "j"
    Private Const cDtvBeginnWährungsKZ As Byte = 179
    Private Const cDtvSonderverarbeitung As Byte = 49
    Private Const cDtvBeginnBasisWährungsBetrag As String = "m"
    Private Const cDtvBeginnBasisWährungsKZ As Byte = 180
    Private Const cDtvBeginnBasisWährungsKurs As String = "n"

    '==============================================================
    ' Zunsatzinfo ab Buchung 183
    ' Zusatzinfoinhalt ab Buchung 184
    Private Const cDtvZusatzInfoArt As Byte = 183
    Private Const cDtvZusatzInfoInhalt As Byte = 184

    Private Const ZusatzInfoArt13b As String = "D_L+L-Art"
    Private Const ZusatzInfoInhalt13b_7 As String = "7"

    ''' <summary>
    ''' Both references are set once in the constructor; the session is read from the clsDatev
    ''' passed in, so that argument must not be Nothing.
    ''' </summary>
    Private _Datev As SELVEVEL.clsDatev = Nothing
    Private _Session As SELVEVEL.clsSELVEVELSession = Nothing


    Friend Sub New(ByVal Datev As SELVEVEL.clsDatev)
        _Datev = Datev
        _Session = _Datev.Parent
    End Sub

    Friend ReadOnly Property Parent() As SELVEVEL.clsDatev
        Get
            Return _Datev
        End Get
    End Property

    ''' <summary>
    ''' MessageID -1 means no problem was found. A failing mandate-settings check gives 767 and
    ''' skips the second check; otherwise, when BookkeepingSystemID is 0, a failing clsDatev
    ''' settings check gives 766.
    ''' </summary>
    Friend Function Validate(ByVal Levels As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim Result As New clsSELVEVELBase.ValidateResult
        Dim Success As Boolean

        With Result
            .MessageID = -1
            .MsgParams = {}
            .InvalidFieldName = ""
            .LogicObject = Me
        End With

        Success = True
        If _Session.MandateSettings.Validate(clsSELVEVELBase.ValdiationLevels.Import).MessageID <> -1 Then
            Result.MessageID = 767
            Success = False
        End If

        If Success = True AndAlso _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then
            If _Datev.DatevSettings.Validate(clsSELVEVELBase.ValdiationLevels.Import).MessageID <> -1 Then
                Result.MessageID = 766
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the number of tabOPExportBalance rows under the given header, counted before the
    ''' files are written. The header row must exist in tabOPExportBalanceHeaders, because bar(0) is
    ''' read without a length check.
    ''' </summary>
    Friend Function WriteOpExportBalance(ByVal OpExportBalanceHeaderID As Integer, ByVal ValueDate As Date) As Integer
        Dim Count As Integer = 0
        Dim EDFileName As String = ""
        Dim ExportDate As Date
        Dim BeraterNo As Integer
        Dim MandateNo As Integer

        Count = 0
        EDFileName = ""
        ' The status is set to failed before any work starts, so if anything below throws, the
        ' settings row keeps this failed status and the "no file" name.
        With _Datev.DatevSettings.MandateSettingsRow
            .LastOPExportBalanceDate = ExportDate
            .LastOPExportBalanceStatus = "Export fehlgeschlagen."
            .LastOPExportBalanceFileName = "Keine Datei erzeugt."
            .AcceptChanges()
        End With

        ' Checks every obligo before any file is touched: a non-EUR currency is rejected, and
        ' under the factoring type ikFTEchtesFactoring a transit account of zero or less is
        ' rejected, since CreateEDBewegDat uses that account as the contra account.
        For Each Obligo As dtsSELVEVELSession.tabSELVEVELObligosRow In _Session.DataSet.tabSELVEVELObligos

            If Obligo.CurrencyCode <> "EUR" Then
                Throw New ApplicationException("Obligo-Nr. " & Obligo.SELVEVELObligoNr.ToString & " hat die Währung" & Obligo.CurrencyCode & ". Für den OP-Ausgleich werden nur EUR unterstützt.")
            End If

            If _Datev.DatevSettings.MandateSettingsRow.SELVEVELFactoringTypeID = clsSELVEVELSession.FactoringTypes.ikFTEchtesFactoring Then
                If Obligo.OpExportBalancesTransitAccount <= 0 Then
                    Throw New ApplicationException("Obligo-Nr. " & Obligo.SELVEVELObligoNr.ToString & ": Verrechnungskonto für OP-Ausgleich fehlt.")
                End If
            End If
        Next

        Using DV As DataView = New DataView(_Session.DataSet.tabOPExportBalance, "OpExportBalanceHeaderID=" & OpExportBalanceHeaderID.ToString, "SELVEVELObligoNr", DataViewRowState.CurrentRows)
            Count = DV.Count
        End Using

        ' 9999 is used for both adviser and client number unless BookkeepingSystemID is 0, in
        ' which case the real numbers come from the settings row.
        BeraterNo = 9999
        MandateNo = 9999

        If _Datev.DatevSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then
            BeraterNo = _Datev.DatevSettings.MandateSettingsRow.DatevBeraterNo
            MandateNo = _Datev.DatevSettings.MandateSettingsRow.MandateNo
        End If

        Try
            EDFileName = CreateDatevFiles(OpExportBalanceHeaderID, ValueDate, _Datev.DatevSettings.MandateSettingsRow.OpExportBalancesFolder, BeraterNo, "Muster", MandateNo)
        Catch ex As Exception

            ' Removes whatever ED/EV files the failed run had already written, so a half-built
            ' export is not left in the folder, and then passes the error on.
            ClearExportFolder()

            Throw ex
        End Try

        Dim bar As dtsSELVEVELSession.tabOPExportBalanceHeadersRow()

        ' The header is stamped only after both files exist; the same timestamp is then copied
        ' into the settings row so the two agree.
        bar = CType(_Session.DataSet.tabOPExportBalanceHeaders.Select("OPExportBalanceHeaderID=" & OpExportBalanceHeaderID.ToString), dtsSELVEVELSession.tabOPExportBalanceHeadersRow())
        With bar(0)
            .OPExportBalanceDate = Now
            .OpExportBalanceValueDate = ValueDate
            .AcceptChanges()
        End With

        With _Datev.DatevSettings.MandateSettingsRow
            .LastOPExportBalanceDate = bar(0).OPExportBalanceDate
            .LastOPExportBalanceStatus = "Die OP-Ausgleichsdaten wurden erfolgreich exportiert."
            .LastOPExportBalanceFileName = EDFileName
            .AcceptChanges()
        End With


        Return Count
    End Function

    ''' <summary>
    ''' Deletes a file only if it has no extension, its trimmed upper-case name starts with EV or
    ''' ED, and what is left after removing every "EV" and "ED" parses as an integer. For example,
    ''' "ED00001" leaves "00001" and "EV01" leaves "01", so both are deleted, while "EDIT" leaves
    ''' "IT" and is kept.
    ''' </summary>
    Private Sub ClearExportFolder()

        Dim AllExportedFiles() As String

        AllExportedFiles = Directory.GetFiles(_Datev.DatevSettings.MandateSettingsRow.OpExportBalancesFolder)
        If AllExportedFiles IsNot Nothing AndAlso AllExportedFiles.Length > 0 Then
            Dim IntNo As Integer

            For Each FullFileName As String In AllExportedFiles
                Dim SplittedFile As Files.SplitFileNameResult

                SplittedFile = Files.SplitFileName(FullFileName)
                If SplittedFile.Extension.Trim.Length = 0 And (SplittedFile.FileName.Trim.ToUpper.StartsWith("EV") Or SplittedFile.FileName.Trim.ToUpper.StartsWith("ED")) Then
                    Dim FN As String

                    FN = SplittedFile.FileName.Trim.ToUpper.Replace("EV", "").Replace("ED", "")
                    If Integer.TryParse(FN, IntNo) Then
                        File.Delete(FullFileName)

                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the full path of the EV file. The settlement number runs from 1 to 69: a stored
    ''' value of 69 becomes 70 and wraps back to 1. It is saved to the settings row only after both
    ''' files are written, so a failed run does not use up a number.
    ''' </summary>
    Friend Function CreateDatevFiles(ByVal HeaderID As Integer, ByVal ValueDate As Date,
                                     ByVal ExportPath As String, ByVal DatevBeraterNo As Integer,
                                     ByVal DatevBeraterName As String, ByVal MandateNo As Integer) As String
        Dim ExportFilename As String
        Dim Val As Integer = 0
        Dim BeraterNummer As String
        Dim MandatenNummer As String
        Dim AbrechnungsNr As String
        Dim BeraterName As String
        Dim HeaderTag As String
        Dim LetzteBlockNr As Integer

        Val = _Datev.DatevSettings.MandateSettingsRow.LastDatevAbrechnungsNr + 1
        If Val > 69 Then
            Val = 1
        End If

        ' Clearing the folder first keeps files from an earlier run from mixing with the ED00001
        ' and EV01 that are about to be written.
        ClearExportFolder() 'sicherheitshalber bevor exportiert wird

        BeraterNummer = Format(DatevBeraterNo, "0000000")
        MandatenNummer = Format(MandateNo, "00000")
        BeraterName = DatevBeraterName
        With New StringBuilder
            .Append(BeraterName)
            ' Pads the name with spaces to nine characters; a name longer than nine makes the
            ' repeat count negative, which StringBuilder.Append rejects with an exception. The
            ' "Muster" passed by WriteOpExportBalance gets three spaces.
            .Append(Chr(32), 9 - (BeraterName.Length))
            BeraterName = .ToString
        End With
        HeaderTag = Format(ValueDate.Year, "0000")

        '### ED-Datei erzeugen

        ExportFilename = ExportPath & "\" & "ED00001"
        ' Four-digit settlement number followed by the two-digit year minus 2000, so settlement 5
        ' with a year offset of 7 gives "000507".
        AbrechnungsNr = Format(Val, "0000") & Format(ValueDate.Year - 2000, "00")
        ' ED must be written first, because its return value, the number of 256-character blocks,
        ' is needed in the EV record.
        LetzteBlockNr = CreateEDBewegDat(ExportFilename, "ED00001", BeraterNummer, BeraterName, MandatenNummer, AbrechnungsNr, HeaderID, ValueDate)
        '### EV-Datei erzeugen
        Dim EVDateiName As String

        EVDateiName = ExportPath & "\" & "EV01"
        CreateEVFile(EVDateiName, "EV01", BeraterNummer, BeraterName, MandatenNummer, AbrechnungsNr, ValueDate, LetzteBlockNr)

        _Datev.DatevSettings.MandateSettingsRow.LastDatevAbrechnungsNr = Val
        _Datev.DatevSettings.MandateSettingsRow.AcceptChanges()

        'Clipboard mit dem Export greifbar machen
        Try
            ' Puts the export folder on the clipboard for convenience; any clipboard error is
            ' swallowed so that a finished export is not reported as failed.
            With My.Computer.Clipboard
                .Clear()
                .SetText(ExportPath)
            End With
        Catch ex As Exception
            'nichts tun
        End Try

        Return EVDateiName

    End Function

    ''' <summary>
    ''' Writes two records with no line breaks, in code page 1252: a first record padded with spaces
    ''' to exactly 128 characters, and a second record padded to the next multiple of 128.
    ''' </summary>
    Private Sub CreateEVFile(ByVal EVFullFileName As String, ByVal EVFileName As String, ByVal BeraterNummer As String,
                             ByVal BeraterName As String, ByVal MandantenNummer As String, ByVal AbrechnungsNr As String,
                             ByVal ValueDate As Date, ByVal LetzteBlockNr As Integer)

        Dim sw As StreamWriter = Nothing

        Try
            sw = New StreamWriter(EVFullFileName, False, System.Text.Encoding.GetEncoding(1252))
            Dim RecordBuffer As String
            RecordBuffer = "001"
            RecordBuffer &= "   "
            RecordBuffer &= BeraterNummer
            RecordBuffer &= BeraterName
            RecordBuffer &= " "
            RecordBuffer &= "00001"
            RecordBuffer &= Format("00001", "")
            Do While Len(RecordBuffer) < 128
                RecordBuffer &= " "
            Loop

            sw.Write(RecordBuffer)

            ' The second record repeats the adviser, client and settlement numbers from the ED
            ' header and gives LetzteBlockNr as five digits, so a run that wrote 3 blocks carries
            ' "00003".
            RecordBuffer = "V"
            RecordBuffer &= "00001"
            RecordBuffer &= Format(cDtvAnwendungsNrFibu, "00")
            RecordBuffer &= "  "

            RecordBuffer &= BeraterNummer
            RecordBuffer &= MandantenNummer
            RecordBuffer &= AbrechnungsNr
            RecordBuffer &= "0000"
            RecordBuffer &= Format(ValueDate, "ddMMyy")
            RecordBuffer &= Format(ValueDate, "ddMMyy")
            RecordBuffer &= "001"
            RecordBuffer &= "    "
            RecordBuffer &= Format(LetzteBlockNr, "00000")
            'Befehlsfolgenummer immer 001, Löschvorlauf noch nicht berücksichtigt
            RecordBuffer &= "001"
            RecordBuffer &= " "
            RecordBuffer &= "1"
            RecordBuffer &= "1"
            RecordBuffer &= ","
            RecordBuffer &= "4"
            RecordBuffer &= ","
            RecordBuffer &= "4"
            RecordBuffer &= ","
            RecordBuffer &= "MUST    "
            Do While (Len(RecordBuffer) Mod 128) <> 0
                RecordBuffer &= " "
            Loop

            sw.Write(RecordBuffer)

            sw.Flush()
            sw.Close()
            sw.Dispose()

        Catch ex As Exception
            ' On failure the writer is closed so the file handle is released before the exception
            ' is passed on; the partly written file stays until ClearExportFolder runs.
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If

            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds the header that opens the first ED block: the two start bytes, the application number
    ''' formatted as two digits, the adviser, client and settlement numbers, and the value date
    ''' twice as ddMMyy, followed by version fields and closed with the record-end letter.
    ''' </summary>
    Private Function CreateEDFileHeaderVollvorlauf(ByVal Abrechnungsnr As String, ByVal BeraterNr As String, ByVal MandantenNr As String, ByVal ValueDate As Date) As String
        Return Chr(cDtvVorlaufbegin) & Chr(cDtvNeuerVorlauf) &
            "1" & "001" & Format(cDtvAnwendungsNrFibu, "00") &
            "  " &
            BeraterNr &
            MandantenNr &
            Abrechnungsnr &
            Format(ValueDate, "ddMMyy") &
            Format(ValueDate, "ddMMyy") &
            "001" & "    " & "                " & "                " & cDtvSatzEnde &
            Chr(cDtvVersionsKennungFibu) &
            Chr(cDtvVersionsnummer) &
            cDtvDelimiter &
            "4" &
            cDtvDelimiter &
            "4" &
            cDtvDelimiter &
            "MUST" &
            Chr(cDtvFeldEnde) &
            cDtvSatzEnde

    End Function

    ''' <summary>
    ''' Returns the number of 256-character blocks written. Bookings are appended to a buffer that
    ''' starts with the header; a block is flushed once the next booking would take it past 250
    ''' characters, and then padded with NUL characters to 256.
    ''' </summary>
    Private Function CreateEDBewegDat(ByVal EDFullFileName As String, ByVal EDFileName As String, ByVal BeraterNummer As String,
                                      ByVal BeraterName As String, ByVal MandantenNummer As String, ByVal AbrechnungsNr As String, ByVal OPExportBalanceHeaderID As Integer, ByVal ValueDate As Date) As Integer
        Dim sw As StreamWriter = Nothing
        Dim BuchungsBetrag As New Decimal
        Dim BuchungsbetragVorzeichen As String
        Dim RecordBuffer As String
        Dim NebenBuchungsBetrag As String

        BuchungsBetrag = 0
        Dim Counter As Integer = 0
        Dim SeitenCounter As Integer = 0
        Dim ust As String = ""
        Dim LineCounter As Integer = 0

        Try
            Dim StrHeader As String = CreateEDFileHeaderVollvorlauf(AbrechnungsNr, BeraterNummer, MandantenNummer, ValueDate)

            sw = New StreamWriter(EDFullFileName, False, System.Text.Encoding.GetEncoding(1252))
            RecordBuffer = StrHeader
            NebenBuchungsBetrag = ""

            '### 4)  - Vorher Datevbookings Tabelle LEEREN!!!

            Dim DatevBookingsTable As dtsSELVEVELSession.tabDatevBookingsDataTable
            ' The table is cleared and its changes accepted, so the bookings below are the only
            ' rows it holds and none of them count as pending changes.
            DatevBookingsTable = _Session.DataSet.tabDatevBookings
            DatevBookingsTable.Clear()
            DatevBookingsTable.AcceptChanges()

            '(Debitorenkontobuchung (Kasse) mit Fibelkontenbuchung (Verrechnungskonto) aufbauen)
            For Each SELVEVELObligo As dtsSELVEVELSession.tabSELVEVELObligosRow In _Session.DataSet.tabSELVEVELObligos
                'Buchungsliste erzeugen
                Dim Filter As String = "SELVEVELObligoNr=" & SELVEVELObligo.SELVEVELObligoNr.ToString & " AND OpExportBalanceHeaderID=" & OPExportBalanceHeaderID.ToString

                ' Makes one booking per balance row of this obligo and header: the debtor account
                ' is debited against the obligo's transit account, and the gross amount is negated
                ' when the sign field is "-".
                Using DV As DataView = New DataView(_Session.DataSet.tabOPExportBalance, Filter, "", DataViewRowState.CurrentRows)
                    For Each DRV As DataRowView In DV
                        Dim OPExportBalanceRow As dtsSELVEVELSession.tabOPExportBalanceRow
                        Dim DatevBooking As dtsSELVEVELSession.tabDatevBookingsRow

                        OPExportBalanceRow = DRV.Row
                        DatevBooking = _Session.DataSet.tabDatevBookings.NewtabDatevBookingsRow()
                        With DatevBooking
                            .Account = OPExportBalanceRow.DebitorenKontoNr   'muss Debitoren Nummer sein!!!!!
                            .ContraAccount = SELVEVELObligo.OpExportBalancesTransitAccount
                            .Amount = OPExportBalanceRow.Betrag_Brutto
                            If OPExportBalanceRow.Betrag_Vorzeichen = "-" Then
                                .Amount = .Amount * (-1)
                            End If
                            .BookingDate = ValueDate
                            .DocNo1 = OPExportBalanceRow.Beleg_Nr_Original       'muss beleg_nr_orginal
                            .BookingText = "SELVEVEL, ObligoNr=" & SELVEVELObligo.SELVEVELObligoNr.ToString
                        End With

                        _Session.DataSet.tabDatevBookings.AddtabDatevBookingsRow(DatevBooking)
                        DatevBooking.AcceptChanges()
                    Next
                End Using
            Next

            '# Und die Buchungen
            For Each DatevBooking As dtsSELVEVELSession.tabDatevBookingsRow In _Session.DataSet.tabDatevBookings
                Counter += 1
                ' The amount is turned into whole cents with an explicit sign: 12.34 becomes
                ' "+1234" and -5.5 becomes "-550". The signed sum in BuchungsBetrag feeds the
                ' closing total.
                ust = Format(DatevBooking.Amount * 100, "0")
                If ust.Substring(0, 1) <> "-" Then
                    ust = "+" & ust
                End If
                BuchungsBetrag += Convert.ToDecimal(DatevBooking.Amount)
                NebenBuchungsBetrag &= ust
                NebenBuchungsBetrag &= "a"
                NebenBuchungsBetrag &= DatevBooking.ContraAccount.ToString.Trim
                If DatevBooking.DocNo1.ToString.Trim.Length > 0 Then
                    NebenBuchungsBetrag &= Chr(cDtvBeginnBeleg1)
                    NebenBuchungsBetrag &= DatevBooking.DocNo1.ToString.Trim
                    NebenBuchungsBetrag &= Chr(cDtvFeldEnde)
                End If

                ' The booking date uses "dMM", so a day below 10 gives three digits (day 5 of
                ' month 3 becomes "503") and other days give four ("1503").
                NebenBuchungsBetrag &= "d"
                NebenBuchungsBetrag &= Format(DatevBooking.BookingDate, "dMM")
                NebenBuchungsBetrag &= "e"
                NebenBuchungsBetrag &= DatevBooking.Account.ToString.Trim
                If DatevBooking.BookingText.ToString.Trim.Length > 0 Then
                    Dim Buchungstext As String

                    Buchungstext = DatevBooking.BookingText.ToString.Trim
                    ' The booking text goes through MakeDatevAscii before it is framed by the
                    ' text-start byte and the field-end byte.
                    Buchungstext = MakeDatevAscii(Buchungstext)
                    NebenBuchungsBetrag &= Chr(cDtvBeginnBuText)
                    NebenBuchungsBetrag &= Buchungstext
                    NebenBuchungsBetrag &= Chr(cDtvFeldEnde)
                End If
                NebenBuchungsBetrag &= Chr(cDtvBeginnWährungsKZ)
                NebenBuchungsBetrag &= "EUR"
                NebenBuchungsBetrag &= Chr(cDtvFeldEnde)
                NebenBuchungsBetrag &= cDtvSatzEnde
                Dim datevsonderverarbeitung As Boolean = False

                'muss die neben Buchung mit in den folgetask 12 um
                'es muss die Länge eines Tasks über 250 geprüft werden
                'wenn > 250, wird das Task 12 mit in den nächsten Task verschoben
                'Ansonsten passt das Task 12 mit in den Vorlauf
                If RecordBuffer.Length + NebenBuchungsBetrag.Length <= 250 Then
                    RecordBuffer &= NebenBuchungsBetrag
                    datevsonderverarbeitung = False
                Else
                    datevsonderverarbeitung = True
                End If

                If datevsonderverarbeitung = True Then
                    With New StringBuilder()
                        .Append(RecordBuffer)
                        .Append(vbNullChar, 256 - RecordBuffer.Length)
                        RecordBuffer = .ToString
                    End With
                    LineCounter += 1
                    sw.Write(RecordBuffer)
                    RecordBuffer = NebenBuchungsBetrag
                End If

                NebenBuchungsBetrag = ""
            Next

            ' The closing total is "w" for a negative sum and "x" otherwise, followed by the
            ' absolute sum in cents as 14 digits, then the record-end and file-end letters, which
            ' gives 17 characters.
            If BuchungsBetrag < 0 Then
                NebenBuchungsBetrag &= "w"
            Else
                NebenBuchungsBetrag &= "x"
            End If
            NebenBuchungsBetrag &= Format(Math.Abs(BuchungsBetrag) * 100, "00000000000000")

            NebenBuchungsBetrag &= cDtvSatzEnde & cDtvDateiEnde

            ' Flushes the last block and the closing total. If both fit within 250 characters they
            ' go out as one block; otherwise the current block is written alone and the total
            ' follows in a block of its own. For example, a 240-character buffer plus the
            ' 17-character total makes two blocks.
            Do While Not RecordBuffer = "" Or Not NebenBuchungsBetrag = ""
                If RecordBuffer.Length + NebenBuchungsBetrag.Length <= 250 Then
                    RecordBuffer &= NebenBuchungsBetrag
                    NebenBuchungsBetrag = ""
                End If
                With New StringBuilder 'ohne Puffer, weil ich es ja löschen will
                    .Append(RecordBuffer)
                    .Append(vbNullChar, 256 - RecordBuffer.Length)
                    RecordBuffer = .ToString
                End With
                LineCounter += 1
                sw.Write(RecordBuffer)
                RecordBuffer = NebenBuchungsBetrag
                NebenBuchungsBetrag = ""
            Loop

            sw.Flush()
            sw.Close()
            sw.Dispose()
        Catch ex As Exception
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
            Throw ex
        End Try

        Return LineCounter

    End Function

    ''' <summary>
    ''' Copies the text character by character; the listed characters are replaced by a single
    ''' character with the given code, and the rest pass through unchanged.
    ''' </summary>
    Private Function MakeDatevAscii(ByVal sText As String) As String
        Dim Result As String = ""
        Dim I As Integer
        Dim Character As String
        Dim ASCIICode As Integer

        For I = 0 To sText.Length - 1
            Character = sText.Substring(I, 1)
            ASCIICode = 0
            ' Only these nine characters are mapped; a code of 0 means no mapping, so the original
            ' character is kept.
            Select Case Character
                Case "§"
                    ASCIICode = 21
                Case "€"
                    ASCIICode = cDtvEuro
                Case "ü"
                    ASCIICode = 129
                Case "ä"
                    ASCIICode = 132
                Case "Ä"
                    ASCIICode = 142
                Case "ö"
                    ASCIICode = 148
                Case "Ö"
                    ASCIICode = 153
                Case "Ü"
                    ASCIICode = 154
                Case "ß"
                    ASCIICode = 225
            End Select

            If ASCIICode <> 0 Then
                Character = Chr(ASCIICode)
            End If

            Result &= Character
        Next

        Return Result

    End Function
End Class
