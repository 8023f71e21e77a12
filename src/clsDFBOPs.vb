' Exports the rows of tabDFBOPs in the session DataSet to a fixed-width, 128-character ASCII text
' file, choosing one of two record layouts by the factoring type in the mandate settings. It also
' fills tabSELVEVELObligoSums with per-obligo totals and builds a Word fax from those totals.
' SetOPSended and SetUeberLimit prepare the data: one deletes an item row and the other flags rows
' with UeberLimit, and the writers read only current rows with UeberLimit=false. WriteOPsMain then
' deletes old files, checks the mapped obligos, writes the file, syncs tabDFBOPsShadow and records
' the outcome on MandateSettingsRow. Nearly every change is committed at once with AcceptChanges,
' so the tables touched here keep no pending row states.
Imports System.Text
Imports ixnoviaUniversal

Friend Class clsDFBOPs

#Region "Member"

    ''' <summary>
    ''' The owning object. Parent returns it, and WriteOPsMain takes the export folder from it.
    ''' </summary>
    Private _SELVEVEL As clsSELVEVEL = Nothing
    ''' <summary>
    ''' Taken from _SELVEVEL.Parent at construction. Every table read or written here belongs to its
    ''' DataSet, and its MandateSettingsRow supplies every setting used.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    ''' <summary>
    ''' Supplies the numbered texts that CreateFaxException carries.
    ''' </summary>
    Private _Messenger As Messenger = Nothing

#End Region

#Region "Public Exception Classes"

    ''' <summary>
    ''' Thrown by WriteOPsMain when an obligo number mapped in tabIncludedAccounts has no current
    ''' row in tabSELVEVELObligos. The message is only that number.
    ''' </summary>
    Friend Class MappedSELVEVELObligoDoesNotExist
        Inherits ApplicationException

        Friend Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

    End Class

    ''' <summary>
    ''' Thrown by CreateSELVEVELFaxCooperativeFactoring with Messenger texts 89 to 92 when Word, the
    ''' template, the new document or the "SELVEVEL" bookmark is unavailable.
    ''' </summary>
    Friend Class CreateFaxException
        Inherits ApplicationException

        Friend Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

    End Class

#End Region

#Region "Constructor"

    Friend Sub New(ByVal SELVEVEL As clsSELVEVEL)
        _SELVEVEL = SELVEVEL
        ' A SELVEVEL with a null Parent, or a session with a null Parent, fails here or on the
        ' next line with a NullReferenceException at construction.
        _Session = _SELVEVEL.Parent

        _Messenger = _Session.Parent.Messenger
    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property Parent As clsSELVEVEL
        Get
            Return _SELVEVEL
        End Get
    End Property

    Friend ReadOnly Property DFBOPsView As DataView
        Get
            ' Each read builds a new view, so the caller owns it and should dispose it.
            ' CurrentRows leaves out rows deleted by SetOPSended. The sort groups rows by obligo,
            ' then account, then document date and number.
            Dim O As New DataView(_Session.DataSet.tabDFBOPs, "", "SELVEVELObligoNr, DebitorenKontoNr, Beleg_Datum, Beleg_Nr", DataViewRowState.CurrentRows)
            Return O
        End Get
    End Property

    Friend ReadOnly Property SELVEVELObligoSumsView As DataView
        Get
            ' Shows the sums rows that WriteOPs_F57 or WriteOPs_F55 add, one for each obligo
            ' written in a run, sorted by obligo number.
            Dim O As New DataView(_Session.DataSet.tabSELVEVELObligoSums, "", "SELVEVELObligoNr", DataViewRowState.CurrentRows)
            Return O
        End Get
    End Property

    Friend ReadOnly Property ObligosWithOP As List(Of Integer)
        Get
            ' Enumerates the table directly rather than a view, so nothing is sorted. Distinct
            ' keeps the first-seen order: rows with obligos 3, 1, 3 give the list 3, 1.
            Dim L As List(Of Integer) = _Session.DataSet.tabDFBOPs.Select(Function(CurrentSELVEVELOp) CurrentSELVEVELOp.SELVEVELObligoNr).Distinct.ToList()
            Return L
        End Get
    End Property


#End Region

#Region "Public Methods"

#Region "Set OP"

    ''' <summary>
    ''' An ID that matches no row is ignored without error. Otherwise the row is logged to
    ''' tabDFBOPsSended as a manual exclusion with the current time, and the item row is deleted so
    ''' no export picks it up.
    ''' </summary>
    Friend Sub SetOPSended(ByVal OPID As Integer)
        Dim DFBOPRow As dtsSELVEVELSession.tabDFBOPsRow = _Session.DataSet.tabDFBOPs.FindByID(OPID)
        If DFBOPRow Is Nothing Then Return

        Dim DFBOPSendedRow As dtsSELVEVELSession.tabDFBOPsSendedRow = _Session.DataSet.tabDFBOPsSended.NewtabDFBOPsSendedRow
        With DFBOPSendedRow
            .SELVEVELExportDate = Now
            .CanBeDeleted = False
            .DebitorenKontoNr = DFBOPRow.DebitorenKontoNr
            .Beleg_Datum = DFBOPRow.Beleg_Datum
            .Beleg_Nr_Original = DFBOPRow.Beleg_Nr_Original
            .Description = "Manueller Ausschluß"
        End With
        _Session.DataSet.tabDFBOPsSended.AddtabDFBOPsSendedRow(DFBOPSendedRow)
        ' Committing the log row at once leaves it Unchanged, so a later RejectChanges on the
        ' table cannot remove it.
        DFBOPSendedRow.AcceptChanges()

        ' A row in the Added state disappears at once; any other row becomes Deleted. In both
        ' cases the CurrentRows views used by DFBOPsView, SetUeberLimit and both writers no longer
        ' see it.
        DFBOPRow.Delete()
    End Sub

    ''' <summary>
    ''' Flags item rows whose account's running total goes above the debtor's LimitUeberwachung. It
    ''' only ever sets UeberLimit to True, never back to False. It affects the export only if it
    ''' runs before WriteOPsMain, because both writers filter on UeberLimit=false.
    ''' </summary>
    Friend Sub SetUeberLimit()
        ' Commits every pending edit in the debtor table first, so its deleted rows are gone and
        ' every row is Unchanged before the view is built.
        _Session.DataSet.tabSELVEVELDebtors.AcceptChanges()

        ' Debtors whose LimitUeberwachung is zero or negative are never checked, so their rows are
        ' never flagged.
        Using DFBDV As New DataView(CType(_Session.DataSet.tabSELVEVELDebtors, DataTable), "LimitUeberwachung>0", "KtoNr", DataViewRowState.CurrentRows)
            For Each SELVEVELDbtR As dtsSELVEVELSession.tabSELVEVELDebtorsRow In DFBDV.Cast(Of DataRowView).Select(Function(RowView) RowView.Row)

                ' The running total follows document date and then number, so the oldest items
                ' count first and the later ones are the ones pushed over the limit.
                Using OPDV As New DataView(_Session.DataSet.tabDFBOPs, "DebitorenKontoNr=" & SELVEVELDbtR.KtoNr.ToString, "Beleg_Datum, Beleg_Nr", DataViewRowState.CurrentRows)
                    Dim SumUeberLimit As Decimal = 0
                    For Each SELVEVELOpR As dtsSELVEVELSession.tabDFBOPsRow In OPDV.Cast(Of DataRowView).Select(Function(RowView) RowView.Row)

                        ' Factoring type 0 negates booking keys 10 and 65. Type 1 negates keys 60
                        ' and 65, but only when Betrag_Vorzeichen is "+". Any other type adds
                        ' every amount as it stands.
                        Dim Sign As Integer = 1
                        Select Case _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID
                            Case 0
                                Select Case SELVEVELOpR.Buchungsschluessel
                                    Case 10, 65
                                        Sign = -1
                                End Select
                            Case 1
                                If SELVEVELOpR.Betrag_Vorzeichen = "+" Then
                                    Select Case SELVEVELOpR.Buchungsschluessel
                                        Case 60, 65
                                            Sign = -1
                                    End Select
                                End If
                        End Select

                        ' Trace with a limit of 1000 and no negated keys: 600 gives a total of 600
                        ' (not flagged), then 500 gives 1100 (flagged). A key-10 row of 300 under
                        ' type 0 brings it to 800 (not flagged), and a further 300 gives 1100
                        ' (flagged).
                        SumUeberLimit += SELVEVELOpR.Betrag_Brutto * Sign

                        ' A row is flagged only while the running total is strictly above the
                        ' limit. A total exactly equal to the limit leaves the row unflagged.
                        If SumUeberLimit > SELVEVELDbtR.LimitUeberwachung Then

                            SELVEVELOpR.UeberLimit = True
                            ' Committing the flag stops it from showing up as a pending change on
                            ' the row.
                            SELVEVELOpR.AcceptChanges()
                        End If

                    Next

                End Using

            Next
        End Using
    End Sub

#End Region

#Region "Write -> V2 VB"

    ''' <summary>
    ''' Returns the number of item records written, leaving out trailer records. An exception from
    ''' the obligo check or from a writer passes to the caller before the settings row is updated,
    ''' so the previous export status stays in place.
    ''' </summary>
    Friend Function WriteOPsMain() As Integer
        Dim LastBalanceDate As Date
        Dim WriteOpsCount As Integer = 0
        ' Directory.GetFiles below throws if this folder does not exist.
        Dim SELVEVELExportPath As String = _SELVEVEL.GetExportPath

        ' The ExportOP clear level is applied before any file is touched and before the writers
        ' add new sums rows.
        _Session.Clear(clsSELVEVELBase.ClearLevels.ExportOP)

        'Delete Files
        If _Session.MandateSettings.MandateSettingsRow.DeleteOldSELVEVELExportFiles Then
            ' The extension is compared in lower case. The "OP_" prefix is case-sensitive, but the
            ' "MandateNo_" prefix is compared against the lowercased name. Files matching either
            ' pattern are deleted whatever BookkeepingSystemID is set.
            Dim FileNames() As String = System.IO.Directory.GetFiles(SELVEVELExportPath)
            If FileNames IsNot Nothing Then
                For Each FileName As String In FileNames
                    Dim FNSplit As Files.SplitFileNameResult = Files.SplitFileName(FileName)
                    If FNSplit.Extension.ToLower = ".txt" Then
                        If FNSplit.FileName.StartsWith("OP_") Then
                            System.IO.File.Delete(FileName)
                        End If
                        If FNSplit.FileName.ToLower.StartsWith(_Session.MandateSettings.MandateSettingsRow.MandateNo.ToString & "_") Then
                            System.IO.File.Delete(FileName)
                        End If
                    End If
                Next
            End If
        End If

        ' Every nonzero obligo number mapped in tabIncludedAccounts must exist in
        ' tabSELVEVELObligos. The first missing one throws with the number as its message. This
        ' happens after old files are deleted but before the new file is written. Zero means the
        ' account is not mapped.
        If _Session.DataSet.tabIncludedAccounts.Count > 0 Then
            ' Collects each distinct nonzero obligo number once, in order of first appearance.
            ' Mappings to 7, 3, 7 give the list 7, 3, so 7 is checked first.
            Dim ObligoAlreadyChecked As New List(Of Integer)
            For Each SELVEVELInclAcc As dtsSELVEVELSession.tabIncludedAccountsRow In _Session.DataSet.tabIncludedAccounts
                If SELVEVELInclAcc.SELVEVELObligoNr <> 0 Then
                    Dim Checked As Boolean = False
                    For Each ObCI As Integer In ObligoAlreadyChecked
                        If ObCI = SELVEVELInclAcc.SELVEVELObligoNr Then
                            Checked = True
                            Exit For
                        End If
                    Next
                    If Not Checked Then
                        ObligoAlreadyChecked.Add(SELVEVELInclAcc.SELVEVELObligoNr)
                    End If
                End If
            Next
            For Each ObCI As Integer In ObligoAlreadyChecked
                ' The filter uses current rows only, so an obligo row that is deleted but not yet
                ' committed counts as missing.
                Using SELVEVEL_Obligos As New DataView(_Session.DataSet.tabSELVEVELObligos, "SELVEVELObligoNr=" & ObCI.ToString, "", DataViewRowState.CurrentRows)
                    If SELVEVEL_Obligos.Count = 0 Then
                        Throw New MappedSELVEVELObligoDoesNotExist(ObCI.ToString)
                    End If
                End Using
            Next
        End If

        ' BookkeepingSystemID 0 names the file after the mandate number, so mandate 123 gives
        ' "123_" followed by the eight-digit day, month and year plus ".txt". ID 1 uses the "OP_"
        ' prefix instead. Any other ID leaves the name empty.
        Dim OPFileName As String = ""

        If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then
            OPFileName = SELVEVELExportPath & "\" & _Session.MandateSettings.MandateSettingsRow.MandateNo.ToString & "_" & Strings.Format(Now, "ddMMyyyy") & ".txt"
        End If

        If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then
            OPFileName = SELVEVELExportPath & "\" & "OP_" & Strings.Format(Now, "ddMMyyyy") & ".txt"
        End If

        ' Factoring types 0 and 1 pick the layout. Any other type writes nothing and leaves the
        ' count at 0, so the status below reads as failed.
        Select Case _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID
            Case 0
                WriteOpsCount = WriteOPs_F57(OPFileName)
            Case 1
                WriteOpsCount = WriteOPs_F55(OPFileName)
        End Select

        ' Runs whatever the count is, so the shadow table always matches the current item rows
        ' after a run that did not throw.
        SyncSELVEVELOpsShadow()

        ' LastExportOPDate is stamped on every run that gets this far. The status text starts as
        ' failed and changes only when records were written. LastExportOPFileName keeps the
        ' previous run's name when nothing was written.
        With _Session.MandateSettings.MandateSettingsRow
            .LastExportOPDate = Now
            .LastExportOPStatus = "Export fehlgeschlagen."
            If WriteOpsCount > 0 Then
                .LastExportOPStatus = "Export erfolgreich abgeschlossen."
                .LastExportOPFileName = OPFileName
            End If
            .AcceptChanges()
        End With

        If WriteOpsCount > 0 Then

            If _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
                ' For type 1 this logs each item to tabDFBOPsSended with the same
                ' LastExportOPDate, which ties the entries to this run. It walks tabDFBOPs itself
                ' rather than the view the writer used, which was filtered on UeberLimit.
                For Each DFBOPR As dtsSELVEVELSession.tabDFBOPsRow In _Session.DataSet.tabDFBOPs
                    Dim DFBOPSR As dtsSELVEVELSession.tabDFBOPsSendedRow = _Session.DataSet.tabDFBOPsSended.NewtabDFBOPsSendedRow()
                    DFBOPSR.DebitorenKontoNr = DFBOPR.DebitorenKontoNr
                    DFBOPSR.Beleg_Nr_Original = DFBOPR.Beleg_Nr_Original
                    DFBOPSR.Beleg_Datum = DFBOPR.Beleg_Datum

                    DFBOPSR.SELVEVELExportDate = _Session.MandateSettings.MandateSettingsRow.LastExportOPDate
                    DFBOPSR.CanBeDeleted = False
                    _Session.DataSet.tabDFBOPsSended.AddtabDFBOPsSendedRow(DFBOPSR)

                    DFBOPSR.AcceptChanges()
                Next
            End If

            If _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
                ' The header is added and committed before the detail rows, because each detail
                ' row copies OPExportBalanceHeaderID from it after the Add.
                Dim SELVEVELExpBalanceHeader As dtsSELVEVELSession.tabOPExportBalanceHeadersRow = _Session.DataSet.tabOPExportBalanceHeaders.NewtabOPExportBalanceHeadersRow

                SELVEVELExpBalanceHeader.SELVEVELExportDate = _Session.MandateSettings.MandateSettingsRow.LastExportOPDate
                SELVEVELExpBalanceHeader.OPExportBalanceDate = LastBalanceDate
                SELVEVELExpBalanceHeader.OpExportBalanceValueDate = LastBalanceDate

                _Session.DataSet.tabOPExportBalanceHeaders.Rows.Add(SELVEVELExpBalanceHeader)
                SELVEVELExpBalanceHeader.AcceptChanges()

                For Each DFBOPR As dtsSELVEVELSession.tabDFBOPsRow In _Session.DataSet.tabDFBOPs
                    ' Each balance row is a snapshot of the item as exported: account, obligo,
                    ' booking key, original number, date, amount and sign.
                    Dim SELVEVELExpBalR As dtsSELVEVELSession.tabOPExportBalanceRow = _Session.DataSet.tabOPExportBalance.NewtabOPExportBalanceRow
                    SELVEVELExpBalR.OPExportBalanceHeaderID = SELVEVELExpBalanceHeader.OPExportBalanceHeaderID
                    SELVEVELExpBalR.DebitorenKontoNr = DFBOPR.DebitorenKontoNr
                    SELVEVELExpBalR.SELVEVELObligoNr = DFBOPR.SELVEVELObligoNr
                    SELVEVELExpBalR.Buchungsschluessel = DFBOPR.Buchungsschluessel
                    SELVEVELExpBalR.Beleg_Nr_Original = DFBOPR.Beleg_Nr_Original
                    SELVEVELExpBalR.Beleg_Datum = DFBOPR.Beleg_Datum
                    SELVEVELExpBalR.Betrag_Brutto = DFBOPR.Betrag_Brutto
                    SELVEVELExpBalR.Betrag_Vorzeichen = DFBOPR.Betrag_Vorzeichen
                    _Session.DataSet.tabOPExportBalance.Rows.Add(SELVEVELExpBalR)
                    SELVEVELExpBalR.AcceptChanges()
                Next
            End If
        End If

        Return WriteOpsCount
    End Function

    ''' <summary>
    ''' Writes layout 57: one 128-character record per item for each obligo, then a 98 trailer for
    ''' each obligo that had items. It fills one tabSELVEVELObligoSums row per obligo and returns
    ''' the number of item records written.
    ''' </summary>
    Private Function WriteOPs_F57(ByVal OpFileName As String) As Integer
        ' Deleting first means a leftover file from the same day is replaced, never appended to.
        If System.IO.File.Exists(OpFileName) Then
            System.IO.File.Delete(OpFileName)
        End If

        Dim Row As dtsSELVEVELSession.tabDFBOPsRow = Nothing
        ' Left at Date's default value. The writer compares against it to treat unset document and
        ' due dates as empty and write spaces for them.
        Dim Undefined As Date
        Dim OPFileStream As System.IO.StreamWriter = Nothing
        Dim OPCount As Integer = 0

        Try

            ' With ASCII encoding each character is one byte, so the 128-character check equals
            ' 128 bytes. Characters outside ASCII are written as "?".
            OPFileStream = New System.IO.StreamWriter(OpFileName, False, System.Text.Encoding.ASCII)

            For Each SELVEVELObligoR As dtsSELVEVELSession.tabSELVEVELObligosRow In _Session.DataSet.tabSELVEVELObligos
                Dim PositionsCount As Integer = 0
                ' A sums row is added and committed for every obligo, even one with no items, so
                ' the fax table lists every obligo. The currency is the obligo's own code unless
                ' IgnoreForeignCurrencies forces "EUR".
                Dim ObligoSum As dtsSELVEVELSession.tabSELVEVELObligoSumsRow = _Session.DataSet.tabSELVEVELObligoSums.NewtabSELVEVELObligoSumsRow
                With ObligoSum
                    .SELVEVELObligoNr = SELVEVELObligoR.SELVEVELObligoNr
                    If Not _Session.MandateSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                        .CurrencyCode = SELVEVELObligoR.CurrencyCode
                    Else
                        .CurrencyCode = "EUR"
                    End If
                    .S_Positions = 0
                    .H_Positions = 0
                    .S_Amount = 0
                    .H_Amount = 0
                End With
                _Session.DataSet.tabSELVEVELObligoSums.AddtabSELVEVELObligoSumsRow(ObligoSum)
                ObligoSum.AcceptChanges()

                ' Rows flagged by SetUeberLimit and deleted rows are skipped. Within an obligo,
                ' records follow account, document number and date.
                Using DFBOPsV As New DataView(_Session.DataSet.tabDFBOPs, "SELVEVELObligoNr=" & SELVEVELObligoR.SELVEVELObligoNr.ToString & " AND UeberLimit=false", "DebitorenKontoNr, Beleg_Nr, Beleg_Datum", DataViewRowState.CurrentRows)
                    For Each DFBOPsR As dtsSELVEVELSession.tabDFBOPsRow In DFBOPsV.Cast(Of DataRowView).Select(Function(RowView) RowView.Row)
                        Row = DFBOPsR

                        Dim OPString As String = ""
                        ' Record layout: columns 1-2 "57", 3-6 obligo, 7 "5", 8-13 account, 16-17
                        ' booking key, 21 complaint flag, 30-38 document number, 39-46 document
                        ' date, 47-54 due date, 55-57 "000", 58-60 currency, 61-71 amount in
                        ' cents, 72-91 reference, 92-128 reserve. Unlisted columns are spaces.
                        OPString = "57"
                        OPString = OPString & Strings.Format(Row.SELVEVELObligoNr, "0000")
                        OPString = OPString & "5"
                        ' The account keeps at most its first six characters: 1234567 becomes
                        ' 123456, and 42 is later written as 000042.
                        Dim KontoNr As String = Row.DebitorenKontoNr.ToString.Trim
                        If KontoNr.Length > 6 Then
                            KontoNr = KontoNr.Substring(0, 6)
                        End If
                        ' CType throws if the trimmed account text is not a valid integer.
                        Dim KtoNrN As Integer = CType(KontoNr, Integer)
                        OPString = OPString & Strings.Format(KtoNrN, "000000")
                        OPString = OPString & Strings.Space(2)
                        OPString = OPString & Strings.Format(Row.Buchungsschluessel, "00")
                        OPString = OPString & Strings.Space(3)
                        If Row.Reklamiert Then
                            OPString = OPString & "1"
                        Else
                            OPString = OPString & " "
                        End If
                        OPString = OPString & Strings.Space(8)
                        ' The number is trimmed, and shorter ones are padded to nine characters. A
                        ' numeric one is zero-padded without its sign ("-123" becomes
                        ' "000000123"). Any other is space-padded on the left ("A12" becomes six
                        ' spaces then "A12"). Nine or more characters pass unchanged.
                        Dim Beleg_Nr As String = Row.Beleg_Nr.Trim
                        If Beleg_Nr.Length < 9 Then
                            Dim N As Integer = 0
                            If Integer.TryParse(Beleg_Nr, N) Then
                                Beleg_Nr = Strings.Format(Math.Abs(N), "000000000")
                            Else
                                Beleg_Nr = Strings.Space(9 - Beleg_Nr.Length) & Beleg_Nr
                            End If
                        End If
                        OPString = OPString & Beleg_Nr
                        ' An unset date writes eight spaces, so the field width stays fixed.
                        If Row.Beleg_Datum <> Undefined Then
                            OPString = OPString & Strings.Format(Row.Beleg_Datum, "ddMMyyyy")
                        Else
                            OPString = OPString & Strings.Space(8)
                        End If
                        If Row.Faelligkeit_Datum <> Undefined Then
                            OPString = OPString & Strings.Format(Row.Faelligkeit_Datum, "ddMMyyyy")
                        Else
                            OPString = OPString & Strings.Space(8)
                        End If
                        OPString = OPString & "000"
                        ' The currency code is written as it stands, so anything other than three
                        ' characters fails the length check below.
                        OPString = OPString & Row.Waehrung_Code
                        ' Converts to whole cents: 1234.56 becomes 123456, written as 00000123456.
                        ' Convert.ToInt32 rounds halves to even, Math.Abs drops the sign, and
                        ' amounts of 21,474,836.48 or more overflow Int32 and throw.
                        Dim Betrag_Brutto As Integer = Math.Abs(Convert.ToInt32(Row.Betrag_Brutto * 100))
                        OPString = OPString & Strings.Format(Betrag_Brutto, "00000000000")

                        ' Reference and reserve are cut or right-padded to exactly 20 and 37
                        ' characters.
                        Dim ReferenzInfo As String = Row.ReferenzInfo.Trim
                        If ReferenzInfo.Length > 20 Then
                            ReferenzInfo = ReferenzInfo.Substring(0, 20)
                        End If
                        If ReferenzInfo.Length < 20 Then
                            ReferenzInfo = ReferenzInfo & Strings.Space(20 - ReferenzInfo.Length)
                        End If
                        OPString = OPString & ReferenzInfo
                        Dim Reserve As String = Row.Reserve.Trim
                        If Reserve.Length > 37 Then
                            Reserve = Reserve.Substring(0, 37)
                        End If
                        If Reserve.Length < 37 Then
                            Reserve = Reserve & Strings.Space(37 - Reserve.Length)
                        End If
                        OPString = OPString & Reserve
                        ' The check catches fields that overrun their width, such as an obligo
                        ' number above 9999, a document number over nine characters or a currency
                        ' code that is not three long. The throw leaves the file written up to the
                        ' previous record.
                        If OPString.Length <> 128 Then
                            Throw New ApplicationException("Satzlängenfehler!")
                        End If
                        OPFileStream.WriteLine(OPString)
                        PositionsCount = PositionsCount + 1

                        ' Booking keys 20 and 60 count on the S side and every other key on the H
                        ' side. Both sums add the signed Betrag_Brutto, not its absolute value.
                        Dim CheckSollHaben As Boolean = True
                        If Row.Buchungsschluessel = 20 Or Row.Buchungsschluessel = 60 Then CheckSollHaben = False

                        If CheckSollHaben Then
                            ObligoSum.H_Positions = ObligoSum.H_Positions + 1
                            ObligoSum.H_Amount = ObligoSum.H_Amount + Row.Betrag_Brutto
                        Else
                            ObligoSum.S_Positions = ObligoSum.S_Positions + 1
                            ObligoSum.S_Amount = ObligoSum.S_Amount + Row.Betrag_Brutto
                        End If

                        ObligoSum.AcceptChanges()
                    Next
                End Using
                Dim ObliSumString As String = ""

                Dim CheckNumber As Integer = 0
                CheckNumber = ObligoSum.H_Positions + ObligoSum.S_Positions
                ' Each written record increments exactly one of H_Positions and S_Positions, so
                ' this holds as long as counting and writing stay together in the loop above.
                If PositionsCount <> CheckNumber Then
                    Throw New ApplicationException("Anzahl der Op-Sätze stimmt nicht mit der Anzahl der OP-Sätzte lt. Kontrollsätzen überein!")
                End If

                ' Trailer layout: "98", the obligo number, today as ddMMyyyy, the total count, the
                ' S count, the S amount in cents as 13 digits, the H count, the H amount, then 73
                ' spaces. Amounts lose their sign: an S total of -150.25 is written as
                ' 0000000015025.
                If PositionsCount > 0 Then
                    OPCount = OPCount + PositionsCount
                    ObliSumString = "98" & Strings.Format(ObligoSum.SELVEVELObligoNr, "0000") & Strings.Format(Now, "ddMMyyyy") & Strings.Format(PositionsCount, "00000")
                    ObliSumString = ObliSumString & Strings.Format(ObligoSum.S_Positions, "00000")
                    Dim Amount As Long = Math.Abs(Convert.ToInt64(ObligoSum.S_Amount * 100))
                    ObliSumString = ObliSumString & Strings.Format(Amount, "0000000000000")
                    ObliSumString = ObliSumString & Strings.Format(ObligoSum.H_Positions, "00000")
                    Amount = Math.Abs(Convert.ToInt64(ObligoSum.H_Amount * 100))
                    ObliSumString = ObliSumString & Strings.Format(Amount, "0000000000000")
                    ObliSumString = ObliSumString & Strings.Space(73)
                    If ObliSumString.Length <> 128 Then
                        Throw New ApplicationException("Satzlängenfehler!")
                    End If
                    OPFileStream.WriteLine(ObliSumString)
                End If
            Next
            ' The stream is closed before returning so the file is complete when the caller syncs
            ' and stamps the settings.
            OPFileStream.Close()
            OPFileStream.Dispose()
            OPFileStream = Nothing

        Catch Ex As Exception
            ' Closes the stream and rethrows with Throw, which keeps the original stack trace. The
            ' partly written file stays on disk, and the sums rows added so far stay in
            ' tabSELVEVELObligoSums.
            If OPFileStream IsNot Nothing Then
                OPFileStream.Close()
                OPFileStream.Dispose()
                OPFileStream = Nothing
            End If
            Throw
        End Try

        Return OPCount
    End Function

    ''' <summary>
    ''' Writes layout 55: one 128-character record per item and no trailer. It fills one
    ''' tabSELVEVELObligoSums row per obligo and returns the number of records written.
    ''' </summary>
    Private Function WriteOPs_F55(ByVal OpFileName As String) As Integer
        If System.IO.File.Exists(OpFileName) Then
            System.IO.File.Delete(OpFileName)
        End If

        Dim Undefined As Date
        Dim OPFileStream As System.IO.StreamWriter = Nothing
        Dim OPCount As Integer = 0

        Try

            OPFileStream = New System.IO.StreamWriter(OpFileName, False, System.Text.Encoding.ASCII)

            For Each SELVEVELObligoR As dtsSELVEVELSession.tabSELVEVELObligosRow In _Session.DataSet.tabSELVEVELObligos
                Dim PositionsCount As Integer = 0
                Dim ObligoSum As dtsSELVEVELSession.tabSELVEVELObligoSumsRow = _Session.DataSet.tabSELVEVELObligoSums.NewtabSELVEVELObligoSumsRow
                With ObligoSum
                    .SELVEVELObligoNr = SELVEVELObligoR.SELVEVELObligoNr
                    If Not _Session.MandateSettings.MandateSettingsRow.IgnoreForeignCurrencies Then
                        .CurrencyCode = SELVEVELObligoR.CurrencyCode
                    Else
                        .CurrencyCode = "EUR"
                    End If
                    .S_Positions = 0
                    .H_Positions = 0
                    .S_Amount = 0
                    .H_Amount = 0
                End With
                _Session.DataSet.tabSELVEVELObligoSums.AddtabSELVEVELObligoSumsRow(ObligoSum)
                ObligoSum.AcceptChanges()

                Using DFBOPsV As New DataView(_Session.DataSet.tabDFBOPs, "SELVEVELObligoNr=" & SELVEVELObligoR.SELVEVELObligoNr.ToString & " AND UeberLimit=false", "DebitorenKontoNr, Beleg_Nr, Beleg_Datum", DataViewRowState.CurrentRows)
                    For Each Row As dtsSELVEVELSession.tabDFBOPsRow In DFBOPsV.Cast(Of DataRowView).Select(Function(RowView) RowView.Row)

                        ' Record layout: columns 1-2 "55", 3-6 obligo, 7 "5", 8-13 account, 16-17
                        ' booking key, 27-35 document number, 36-41 document date as ddMMyy, 48-50
                        ' days to due date, 51-59 amount in cents, 60 sign, 90 "B" for bonus
                        ' credit, 91-93 currency. Unlisted columns are spaces.
                        Dim OPString As String = ""
                        OPString = "55"
                        OPString = OPString & Strings.Format(Row.SELVEVELObligoNr, "0000")
                        OPString = OPString & "5"
                        Dim KontoNr As String = Row.DebitorenKontoNr.ToString.Trim
                        If KontoNr.Length > 6 Then
                            KontoNr = KontoNr.Substring(0, 6)
                        End If
                        Dim KtoNrN As Integer = CType(KontoNr, Integer)
                        OPString = OPString & Strings.Format(KtoNrN, "000000")
                        OPString = OPString & Strings.Space(2)
                        OPString = OPString & Strings.Format(Row.Buchungsschluessel, "00")
                        OPString = OPString & Strings.Space(9)

                        ' The number is not trimmed; zeros are added on the left until it is nine
                        ' long. "4711" becomes "000004711" and "A1" becomes "0000000A1". A longer
                        ' number fails the length check.
                        Dim Beleg_Nr As String = Row.Beleg_Nr
                        Do Until Beleg_Nr.Length >= 9
                            Beleg_Nr = "0" & Beleg_Nr
                        Loop
                        OPString = OPString & Beleg_Nr

                        If Row.Beleg_Datum <> Undefined Then
                            OPString = OPString & Strings.Format(Row.Beleg_Datum, "ddMMyy")
                        Else
                            OPString = OPString & Strings.Space(6)
                        End If
                        OPString = OPString & "      "

                        Dim VerzugValid As Boolean = False
                        Dim VerzugTage As Integer = 0
                        ' Days are counted from the document date to the due date. A due date 30
                        ' days after the document date writes "030"; zero, negative or unset
                        ' leaves three spaces. A span of 1000 days or more gives four digits and
                        ' fails the length check.
                        If Row.Faelligkeit_Datum <> Undefined Then
                            VerzugTage = Microsoft.VisualBasic.DateDiff(DateInterval.Day, Row.Beleg_Datum, Row.Faelligkeit_Datum)
                            If VerzugTage > 0 Then
                                VerzugValid = True
                            End If
                        End If

                        If VerzugValid And VerzugTage <> 0 Then
                            OPString = OPString & Strings.Format(VerzugTage, "000")
                        Else
                            OPString = OPString & "   "
                        End If

                        ' Nine digits of cents cap the field at 9,999,999.99. Larger amounts fail
                        ' the length check, and above 21,474,836.47 the Int32 conversion throws
                        ' first.
                        Dim Betrag_Brutto As Integer = Math.Abs(Convert.ToInt32(Row.Betrag_Brutto * 100))
                        OPString = OPString & Strings.Format(Betrag_Brutto, "000000000")

                        ' The sign is written as it stands, so it must be exactly one character to
                        ' keep the length at 128.
                        OPString = OPString & Row.Betrag_Vorzeichen
                        OPString = OPString & Strings.Space(29)

                        If Row.Bonusgutschrift Then
                            OPString = OPString & "B"
                        Else
                            OPString = OPString & " "
                        End If
                        OPString = OPString & Row.Waehrung_Code

                        OPString = OPString & Strings.Space(35)
                        If OPString.Length <> 128 Then
                            Throw New ApplicationException("Satzlängenfehler!")
                        End If
                        OPFileStream.WriteLine(OPString)
                        PositionsCount = PositionsCount + 1

                        Dim CheckSollHaben As Boolean = True
                        ' Only a "-" sign counts on the S side. "+" and any other value count on
                        ' the H side.
                        If Row.Betrag_Vorzeichen = "-" Then CheckSollHaben = False

                        If CheckSollHaben Then
                            ObligoSum.H_Positions = ObligoSum.H_Positions + 1
                            ObligoSum.H_Amount = ObligoSum.H_Amount + Row.Betrag_Brutto
                        Else
                            ObligoSum.S_Positions = ObligoSum.S_Positions + 1
                            ObligoSum.S_Amount = ObligoSum.S_Amount + Row.Betrag_Brutto
                        End If

                        ObligoSum.AcceptChanges()
                    Next
                End Using

                Dim CheckNumber As Integer = 0
                CheckNumber = ObligoSum.H_Positions + ObligoSum.S_Positions
                If PositionsCount <> CheckNumber Then
                    Throw New ApplicationException("Anzahl der Op-Sätze stimmt nicht mit der Anzahl der OP-Sätzte lt. Kontrollsätzen überein!")
                End If

                ' This layout writes no trailer. The counts and amounts exist only in
                ' tabSELVEVELObligoSums.
                OPCount = OPCount + PositionsCount

            Next
            OPFileStream.Close()
            OPFileStream.Dispose()
            OPFileStream = Nothing

        Catch Ex As Exception
            ' Closes the stream and rethrows. The partial file and the sums rows added so far
            ' remain.
            If OPFileStream IsNot Nothing Then
                OPFileStream.Close()
                OPFileStream.Dispose()
                OPFileStream = Nothing
            End If
            Throw Ex
        End Try

        Return OPCount
    End Function

    ''' <summary>
    ''' Keeps tabDFBOPsShadow in line with tabDFBOPs, keyed on the pair of Beleg_Nr_Original and
    ''' SELVEVELObligoNr. The first pass removes shadow rows whose item is gone. The second adds or
    ''' refreshes one per item, carrying the complaint and bonus-credit flags.
    ''' </summary>
    Private Sub SyncSELVEVELOpsShadow()
        Using DFBOPSV As New DataView(_Session.DataSet.tabDFBOPsShadow, "", "", DataViewRowState.CurrentRows)
            For Each DFBOPShadowR As dtsSELVEVELSession.tabDFBOPsShadowRow In DFBOPSV.Cast(Of DataRowView).Select(Function(RowView) RowView.Row)
                ' Single quotes are doubled for the RowFilter string literal, so "AB'12" is
                ' searched as 'AB''12'.
                Using DFBOPV As New DataView(_Session.DataSet.tabDFBOPs, "Beleg_Nr_Original='" & DFBOPShadowR.Beleg_Nr_Original.Replace("'", "''") & "' AND SELVEVELObligoNr=" & DFBOPShadowR.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)
                    If DFBOPV.Count = 0 Then
                        DFBOPShadowR.Delete()
                    End If
                End Using
            Next
        End Using

        ' Commits the deletions before the second pass, so the shadow table holds only surviving
        ' rows when matches are looked up.
        _Session.DataSet.tabDFBOPsShadow.AcceptChanges()

        For Each DFBOPR As dtsSELVEVELSession.tabDFBOPsRow In _Session.DataSet.tabDFBOPs
            Using DFBOPSV As New DataView(_Session.DataSet.tabDFBOPsShadow, "Beleg_Nr_Original='" & DFBOPR.Beleg_Nr_Original.Replace("'", "''") & "' AND SELVEVELObligoNr=" & DFBOPR.SELVEVELObligoNr.ToString, "", DataViewRowState.CurrentRows)
                If DFBOPSV.Count = 0 Then
                    ' New shadow rows stay Added until the AcceptChanges at the end.
                    _Session.DataSet.tabDFBOPsShadow.AddtabDFBOPsShadowRow(DFBOPR.SELVEVELObligoNr, DFBOPR.Beleg_Nr_Original, DFBOPR.Reklamiert, DFBOPR.Bonusgutschrift)

                Else
                    ' Only the first matching shadow row is updated; any further rows with the
                    ' same key keep their old flags.
                    With CType(DFBOPSV.Item(0).Row, dtsSELVEVELSession.tabDFBOPsShadowRow)
                        .Reklamiert = DFBOPR.Reklamiert
                        .Bonusgutschrift = DFBOPR.Bonusgutschrift
                        .AcceptChanges()
                    End With
                End If
            End Using
        Next

        ' Leaves the shadow table with no pending changes.
        _Session.DataSet.tabDFBOPsShadow.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns LastExportOPPresentationListNo, adding one when the last export was before today.
    ''' With 7 stored and a last export yesterday it returns 8; after an export earlier today it
    ''' returns 7. The value is not stored, and WriteOPsMain stamps today's date, so calling this
    ''' after an export on the same day gives no increment.
    ''' </summary>
    Friend Function GetNewPresentationListNo() As Integer
        Dim NewPresentationListNo As Integer

        NewPresentationListNo = _Session.MandateSettings.MandateSettingsRow.LastExportOPPresentationListNo

        If _Session.MandateSettings.MandateSettingsRow.LastExportOPDate.Date < Now.Date Then
            NewPresentationListNo = NewPresentationListNo + 1
        End If

        Return NewPresentationListNo
    End Function

    ''' <summary>
    ''' Creates a document from the template in Word and adds a totals table at the "SELVEVEL"
    ''' bookmark. It then fills the KTOAZGNR, KTOAZGDATUM and SCHECKNR bookmarks. Returns True or
    ''' throws.
    ''' </summary>
    Friend Function CreateSELVEVELFaxCooperativeFactoring(ByVal KtoAzgNr As String, ByVal KtoAzgDate As String, ByVal ScheckNr As String) As Boolean
        Dim Ret As Boolean = False

        Dim SELVEVELFaxWord As Microsoft.Office.Interop.Word.Application = Nothing
        Dim SELVEVELFaxDocument As Microsoft.Office.Interop.Word.Document = Nothing
        ' True only when this method created Word. It decides whether a failure quits Word or only
        ' closes the new document.
        Dim WordStartedHere As Boolean = False

        With _Session.MandateSettings.MandateSettingsRow

            Try
                Try
                    ' GetObject attaches to a running Word. When none is running it throws, and
                    ' that is ignored so a new instance can be tried.
                    SELVEVELFaxWord = CType(Microsoft.VisualBasic.GetObject(, "Word.Application"), Microsoft.Office.Interop.Word.Application)
                Catch ex As Exception

                End Try

                If SELVEVELFaxWord Is Nothing Then
                    Try
                        ' A newly started Word is made visible and maximized, then given 2.5
                        ' seconds before use.
                        SELVEVELFaxWord = CType(CreateObject("Word.Application"), Microsoft.Office.Interop.Word.Application)
                        WordStartedHere = True
                        SELVEVELFaxWord.Visible = True
                        SELVEVELFaxWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateMaximize
                        System.Threading.Thread.Sleep(2500)
                    Catch Ex As Exception
                        SELVEVELFaxWord = Nothing
                    End Try
                End If

                If SELVEVELFaxWord Is Nothing Then
                    Throw New CreateFaxException(_Messenger.Message(92).Text)
                End If

                ' The template path comes from the mandate settings. A missing file throws message
                ' 89 with that path.
                If Not System.IO.File.Exists(.SELVEVELFaxWordTemplateFileName) Then
                    Throw New CreateFaxException(_Messenger.Message(89).Text(.SELVEVELFaxWordTemplateFileName))
                End If

                Dim WordOpenSucc As Boolean = False

                ' Up to four attempts to create a visible document from the template, with 2.5
                ' seconds after each failure. If all four fail, message 91 is thrown.
                For Cnt As Integer = 0 To 3
                    Try
                        SELVEVELFaxDocument = SELVEVELFaxWord.Documents.Add(.SELVEVELFaxWordTemplateFileName, False, Microsoft.Office.Interop.Word.WdNewDocumentType.wdNewBlankDocument, True)
                        WordOpenSucc = True
                        Exit For
                    Catch ex2 As Exception
                        System.Threading.Thread.Sleep(2500)
                    End Try
                Next

                If Not WordOpenSucc Then
                    Throw New CreateFaxException(_Messenger.Message(91).Text(.SELVEVELFaxWordTemplateFileName))
                End If

                Dim LoopCount As Integer = 0
                Dim LoopContinue As Boolean = False
                ' Each attempt repeats every step below, including adding the table after removing
                ' the one of a failed attempt, and waits 1.5 seconds after a failure. The sixth
                ' failed attempt rethrows.
                Do Until LoopContinue

                    LoopContinue = True
                    Dim FaxTable As Microsoft.Office.Interop.Word.Table = Nothing

                    Try
                        ' Every attempt activates the document and pauses a second before moving
                        ' the selection.
                        SELVEVELFaxDocument.Activate()

                        System.Threading.Thread.Sleep(1000)

                        Dim BookmarkExists As Boolean = False
                        ' The name match is exact and case-sensitive. A missing bookmark is thrown
                        ' inside the retried block, so it goes through every retry and its pauses
                        ' before reaching the caller.
                        For Each SELVEVELBookmark As Microsoft.Office.Interop.Word.Bookmark In SELVEVELFaxDocument.Bookmarks
                            If SELVEVELBookmark.Name = "SELVEVEL" Then
                                BookmarkExists = True
                                Exit For
                            End If
                        Next

                        If Not BookmarkExists Then
                            Throw New CreateFaxException(_Messenger.Message(90).Text(.SELVEVELFaxWordTemplateFileName))
                        End If

                        SELVEVELFaxWord.Selection.GoTo(Microsoft.Office.Interop.Word.WdGoToItem.wdGoToBookmark, , , "SELVEVEL")

                        With SELVEVELFaxDocument.Bookmarks
                            .DefaultSorting = Microsoft.Office.Interop.Word.WdBookmarkSortBy.wdSortByName
                            .ShowHidden = True
                        End With

                        ' Two rows per sums row plus one header row, with five columns. Three
                        ' obligos give 7 rows.
                        Dim RowCount As Integer = _Session.DataSet.tabSELVEVELObligoSums.Rows.Count * 2 + 1
                        FaxTable = SELVEVELFaxDocument.Tables.Add(SELVEVELFaxWord.Selection.Range, RowCount, 5, Microsoft.Office.Interop.Word.WdDefaultTableBehavior.wdWord9TableBehavior, Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitFixed)

                        ' The header is typed cell by cell from the left, leaving the cursor in
                        ' the fifth header cell. The moves in the loop below start from there.
                        SELVEVELFaxWord.Selection.TypeText("Obligo-Nr.")
                        SELVEVELFaxWord.Selection.SelectCell()
                        SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                        SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCell)
                        SELVEVELFaxWord.Selection.TypeText("Firma")
                        SELVEVELFaxWord.Selection.SelectCell()
                        SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                        SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCell)
                        SELVEVELFaxWord.Selection.TypeText("Anzahl-" & vbVerticalTab & "Posten")
                        SELVEVELFaxWord.Selection.SelectCell()
                        SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                        SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCell)
                        SELVEVELFaxWord.Selection.TypeText("Betrag" & vbVerticalTab & "(Soll/Haben)")
                        SELVEVELFaxWord.Selection.SelectCell()
                        SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                        SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCell)
                        SELVEVELFaxWord.Selection.TypeText("Währung")
                        SELVEVELFaxWord.Selection.SelectCell()
                        SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                        SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter

                        ' Each sums row fills the next two table rows in table order. Obligo
                        ' number and company are merged across both rows; S and H counts, amounts
                        ' and the currency go on the upper and lower rows. Every move is relative
                        ' to the cursor, so changing columns means changing these moves.
                        For Each ObliSumR As dtsSELVEVELSession.tabSELVEVELObligoSumsRow In _Session.DataSet.tabSELVEVELObligoSums.Rows
                            ' Looks up the obligo to get the company name for the merged second
                            ' column.
                            Dim ObligoR As dtsSELVEVELSession.tabSELVEVELObligosRow = _Session.DataSet.tabSELVEVELObligos.FindBySELVEVELObligoNr(ObliSumR.SELVEVELObligoNr)
                            SELVEVELFaxWord.Selection.MoveDown(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1)
                            SELVEVELFaxWord.Selection.MoveLeft(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, 4)
                            SELVEVELFaxWord.Selection.MoveDown(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1, Microsoft.Office.Interop.Word.WdMovementType.wdExtend)
                            SELVEVELFaxWord.Selection.Cells.Merge()
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.TypeText(ObliSumR.SELVEVELObligoNr.ToString)
                            SELVEVELFaxWord.Selection.Cells.Item(1).RightPadding = SELVEVELFaxWord.CentimetersToPoints(CType(0.25, Single))
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCell)
                            SELVEVELFaxWord.Selection.MoveDown(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1, Microsoft.Office.Interop.Word.WdMovementType.wdExtend)
                            SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, 1, Microsoft.Office.Interop.Word.WdMovementType.wdExtend)
                            SELVEVELFaxWord.Selection.MoveLeft(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, 1, Microsoft.Office.Interop.Word.WdMovementType.wdExtend)
                            SELVEVELFaxWord.Selection.Cells.Merge()
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphLeft
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.TypeText(ObligoR.SELVEVELCompanyName)
                            SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCell)
                            SELVEVELFaxWord.Selection.TypeText("S " & ObliSumR.S_Positions.ToString)
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.Cells.Item(1).RightPadding = SELVEVELFaxWord.CentimetersToPoints(CType(0.25, Single))
                            SELVEVELFaxWord.Selection.MoveDown(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1)
                            SELVEVELFaxWord.Selection.TypeText("H " & ObliSumR.H_Positions.ToString)
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.Cells.Item(1).RightPadding = SELVEVELFaxWord.CentimetersToPoints(CType(0.25, Single))
                            SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, 1)
                            SELVEVELFaxWord.Selection.MoveUp(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1)
                            ' The custom format follows the current culture: 1234567.5 prints as
                            ' 1,234,567.50 in English settings and as 1.234.567,50 in German ones.
                            Dim AmountStringS As String = "S " & Strings.Format(ObliSumR.S_Amount, "###,###,##0.00")
                            SELVEVELFaxWord.Selection.TypeText(AmountStringS)
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.Cells.Item(1).RightPadding = SELVEVELFaxWord.CentimetersToPoints(CType(0.25, Single))
                            SELVEVELFaxWord.Selection.MoveDown(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1)
                            Dim AmountStringH As String = "H " & Strings.Format(ObliSumR.H_Amount, "###,###,##0.00")
                            SELVEVELFaxWord.Selection.TypeText(AmountStringH)
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.Cells.Item(1).RightPadding = SELVEVELFaxWord.CentimetersToPoints(CType(0.25, Single))
                            SELVEVELFaxWord.Selection.MoveRight(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, 1)
                            SELVEVELFaxWord.Selection.MoveUp(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1)
                            SELVEVELFaxWord.Selection.TypeText(ObliSumR.CurrencyCode)
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.MoveDown(Microsoft.Office.Interop.Word.WdUnits.wdLine, 1)
                            SELVEVELFaxWord.Selection.TypeText(ObliSumR.CurrencyCode)
                            SELVEVELFaxWord.Selection.SelectCell()
                            SELVEVELFaxWord.Selection.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
                            SELVEVELFaxWord.Selection.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
                            SELVEVELFaxWord.Selection.Cells.Item(1).RightPadding = SELVEVELFaxWord.CentimetersToPoints(CType(0.25, Single))

                            Ret = True
                        Next


                        ' These three bookmarks are matched case-insensitively, and only the first
                        ' match of each is filled. A missing one is skipped without error.
                        For Each SELVEVELBookmark As Microsoft.Office.Interop.Word.Bookmark In SELVEVELFaxDocument.Bookmarks
                            If SELVEVELBookmark.Name.ToUpper = "KTOAZGNR" Then
                                SELVEVELBookmark.Select()
                                SELVEVELFaxWord.Selection.TypeText(KtoAzgNr)
                                Exit For
                            End If
                        Next

                        For Each SELVEVELBookmark As Microsoft.Office.Interop.Word.Bookmark In SELVEVELFaxDocument.Bookmarks
                            If SELVEVELBookmark.Name.ToUpper = "KTOAZGDATUM" Then
                                SELVEVELBookmark.Select()
                                SELVEVELFaxWord.Selection.TypeText(KtoAzgDate)
                                Exit For
                            End If
                        Next

                        For Each SELVEVELBookmark As Microsoft.Office.Interop.Word.Bookmark In SELVEVELFaxDocument.Bookmarks
                            If SELVEVELBookmark.Name.ToUpper = "SCHECKNR" Then
                                SELVEVELBookmark.Select()
                                SELVEVELFaxWord.Selection.TypeText(ScheckNr)
                                Exit For
                            End If
                        Next

                    Catch ex As Exception
                        ' Removes the partial table from a failed attempt so the next attempt
                        ' starts again at the bookmark. Errors during removal are ignored.
                        If FaxTable IsNot Nothing Then
                            Try
                                FaxTable.Delete()
                            Catch
                            End Try
                        End If
                        My.Application.DoEvents()
                        System.Threading.Thread.Sleep(1500)
                        LoopCount = LoopCount + 1
                        If LoopCount > 5 Then
                            Throw ex
                        End If
                        LoopContinue = False
                    End Try
                Loop

                ' Set again so an empty sums table, which gives a header-only table, still returns
                ' True.
                Ret = True

                ' On success Word stays open with the new document for the user; only this
                ' reference is dropped.
                SELVEVELFaxWord = Nothing

            Catch ex As Exception
                If SELVEVELFaxWord IsNot Nothing Then
                    ' A Word started here is quit without saving. In an already running Word only
                    ' the new document is closed without saving.
                    If WordStartedHere Then
                        CType(SELVEVELFaxWord, Microsoft.Office.Interop.Word._Application).Quit(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                    ElseIf SELVEVELFaxDocument IsNot Nothing Then
                        CType(SELVEVELFaxDocument, Microsoft.Office.Interop.Word._Document).Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                    End If
                End If
                Throw ex
            End Try
        End With

        Return Ret
    End Function

    ''' <summary>
    ''' Prints through clsSELVEVELMeldungsfaxKomfortFactoring using the last export date, and always
    ''' returns False.
    ''' </summary>
    Friend Function CreateSELVEVELFaxComfortFactoring(ByVal NewPresentationListNo As Integer, ByVal Bounds As Rectangle) As Boolean
        ' LastExportOPDate is read through _SELVEVEL.Parent, the same session object that _Session
        ' was taken from in the constructor.
        Dim MF As New clsSELVEVELMeldungsfaxKomfortFactoring(Me, NewPresentationListNo, _SELVEVEL.Parent.MandateSettings.MandateSettingsRow.LastExportOPDate)
        MF.Print()
        Return False
    End Function

#End Region

#End Region

End Class
