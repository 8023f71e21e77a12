Imports SELVEVEL

''' <summary>
''' The jobs of the pages in the navigation tree, run through the Friend methods their buttons
''' call, and the edits of a page through its grid.
''' </summary>
Public Class FormsTests

    ''' <summary>
    ''' A DATEV mandate of the given factoring type (0 cooperative, 1 comfort) with its folders,
    ''' obligo 1 in EUR and two open items of account 10001.
    ''' </summary>
    Private Shared Function NewSession(env As TestEnvironment, FactoringTypeID As Integer) As clsSELVEVELSession
        ' Each call creates a fresh converter and mandate number 5 in the test's folder. The
        ' export, balance and fax folders all lie under the data path, so the assertions can look
        ' into them.
        Dim Converter As clsSELVEVELBase = env.NewConverter()
        Converter.CreateMandate(5, "Forms-Mandant")
        Dim Session As clsSELVEVELSession = Converter.Session
        With Session.MandateSettings.MandateSettingsRow
            .SELVEVELFactoringTypeID = FactoringTypeID
            .DatevProgFolder = AppDomain.CurrentDomain.BaseDirectory
            .DatevExportFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "Export")).FullName
            .SELVEVELExportFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "SELVEVEL")).FullName
            .OpExportBalancesFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "Ausgleich")).FullName
            .SELVEVELFactoringStartDate = New Date(2026, 1, 1)
        End With
        With Session.DataSet
            ' The first three arguments are the obligo number 1, the currency and the company
            ' name. Its validity from 2000 to 2050 encloses the OPs' January and February 2026
            ' dates.
            .tabSELVEVELObligos.AddtabSELVEVELObligosRow(1, "EUR", "Muster Factoring", 1360, New Date(2000, 1, 1), New Date(2050, 12, 31))
            ' R1 with sign "-" is the invoice and G1 with "+" the credit. Both belong to account
            ' 10001 and obligo 1.
            AddOP(Session, "R1", 119D, "-")
            AddOP(Session, "G1", 19D, "+")
        End With
        Return Session
    End Function

    ''' <summary>
    ''' AddOP puts an OP directly into tabDFBOPs without any import. The sign "-" gives
    ''' Buchungsschluessel 20 and any other sign 60. Every OP is dated 15.1.2026, due 14.2.2026, in
    ''' EUR, not over the limit, not disputed and not a bonus credit.
    ''' </summary>
    Private Shared Sub AddOP(Session As clsSELVEVELSession, BelegNr As String, Betrag As Decimal, Vorzeichen As String)
        Dim OP As dtsSELVEVELSession.tabDFBOPsRow = Session.DataSet.tabDFBOPs.NewtabDFBOPsRow
        With OP
            .DebitorenKontoNr = 10001
            .SELVEVELObligoNr = 1
            .Buchungsschluessel = If(Vorzeichen = "-", 20, 60)
            .Betrag_Vorzeichen = Vorzeichen
            .Betrag_Brutto = Betrag
            .Beleg_Nr = BelegNr
            .Beleg_Nr_Original = BelegNr
            .Beleg_Datum = New Date(2026, 1, 15)
            .Faelligkeit_Datum = New Date(2026, 2, 14)
            .Waehrung_Code = "EUR"
            .UeberLimit = False
            .Reklamiert = False
            .Bonusgutschrift = False
        End With
        Session.DataSet.tabDFBOPs.AddtabDFBOPsRow(OP)
    End Sub

    ''' <summary>Adds a debtor of the given obligo with every value the debtors page shows.</summary>
    Private Shared Function AddDebtor(Session As clsSELVEVELSession, KtoNr As Integer, ObligoNr As Integer) As dtsSELVEVELSession.tabSELVEVELDebtorsRow
        ' LastExportDate = New Date gives 1.1.0001, the value a debtor that was never exported
        ' keeps.
        Dim Debtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow
        With Debtor
            .KtoNr = KtoNr
            .SELVEVELObligoNr = ObligoNr
            .Name = "Muster GmbH"
            .NettoTage = 30
            .LimitWunsch = 5000
            .LimitUeberwachung = 0
            .LastExportDate = New Date
            .Reworked = False
        End With
        Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(Debtor)
        Return Debtor
    End Function

    ''' <summary>
    ''' Cancels the windows of Windows Forms itself (the print dialog of the Einreichungsliste) that
    ''' open while Body runs, so the test never waits for a user.
    ''' </summary>
    Private Shared Sub ClosingDialogs(Body As Action)
        ' The Windows Forms timer ticks on this thread, only while messages are pumped, for
        ' example inside a modal dialog's loop. Every 300 ms it cancels and closes each open form
        ' from the System.Windows.Forms assembly and leaves the program's own forms alone. ToList
        ' copies OpenForms first, because Close changes that collection while it is being walked.
        Dim Closer As New Timer With {.Interval = 300}
        AddHandler Closer.Tick,
            Sub()
                For Each OpenForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If OpenForm.GetType().Assembly Is GetType(Form).Assembly Then
                        OpenForm.DialogResult = DialogResult.Cancel
                        OpenForm.Close()
                    End If
                Next
            End Sub
        ' Body runs on this same thread. The Finally block stops and frees the timer even when an
        ' assertion inside Body fails, so no closer keeps running into the next test.
        Closer.Start()
        Try
            Body()
        Finally
            Closer.Stop()
            Closer.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ComfortOPExportWritesTheOPFileAndStoresTheListNumber()
        Using env As New TestEnvironment()
            ' Factoring type 1 is the comfort mandate. ExportOPs hands the dialog to the callback,
            ' which shows it non-modally, pumps messages and returns whether OK was chosen; that
            ' reply decides whether the export goes on.
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Page As New frmSELVEVELOps(Session.SELVEVEL.DFBOPs)
            Dim Count As Integer = 0
            ClosingDialogs(
                Sub()
                    Count = Page.ExportOPs(
                        Function(Dlg As Form)
                            Dim Comfort As dlgMeldungsfaxKomfortFactoring = DirectCast(Dlg, dlgMeldungsfaxKomfortFactoring)
                            Comfort.Show()
                            ' DoEvents lets the dialog finish loading, so its proposed list number
                            ' is filled in before it is read.
                            Application.DoEvents()
                            ' The dialog proposes the next list number: the first export gives 1.
                            Assert.Equal("1", Comfort.txtNewExportOPPresentationListNo.Text)
                            Comfort.txtNewExportOPPresentationListNo.Text = "7"
                            Comfort.OK_Button.PerformClick()
                            Return Comfort.DialogResult = DialogResult.OK
                        End Function)
                End Sub)

            ' Both OPs are exported. The file is named after mandate 5 and today's date, with one
            ' line per OP. The typed number 7 replaces the proposed 1 as the stored list number,
            ' and the export leaves exactly one balance header.
            Assert.Equal(2, Count)
            Dim OPFile As String = Path.Combine(env.DataPath, "SELVEVEL", "5_" & Format(Now, "ddMMyyyy") & ".txt")
            Assert.Equal(2, File.ReadAllLines(OPFile).Length)
            Assert.Equal(7, Session.MandateSettings.MandateSettingsRow.LastExportOPPresentationListNo)
            Assert.Single(Session.DataSet.tabOPExportBalanceHeaders)
        End Using
    End Sub

    <Fact>
    Public Sub CooperativeOPExportWritesTheOPFileAndTheFaxDocument()
        Using env As New TestEnvironment()
            ' Factoring type 0 is the cooperative mandate. Its template carries the placeholders
            ' [[KTOAZGNR]], [[KTOAZGDATUM]] and [[SELVEVEL]], which the fax document fills in.
            Dim Session As clsSELVEVELSession = NewSession(env, 0)
            Dim Template As String = Path.Combine(env.DataPath, "Meldungsfax.txt")
            File.WriteAllText(Template, "Kontoauszug [[KTOAZGNR]] vom [[KTOAZGDATUM]]" & vbLf & "[[SELVEVEL]]" & vbLf)
            Session.MandateSettings.MandateSettingsRow.SELVEVELFaxWordTemplateFileName = Template
            ' Starting one second early lets the search below accept only documents written during
            ' this test, so files left in the temporary folder by earlier runs are ignored.
            Dim Started As Date = Now.AddSeconds(-1)
            Dim Page As New frmSELVEVELOps(Session.SELVEVEL.DFBOPs)

            Dim Count As Integer = Page.ExportOPs(
                Function(Dlg As Form)
                    Dim Cooperative As dlgMeldungsfaxKoopFactoring = DirectCast(Dlg, dlgMeldungsfaxKoopFactoring)
                    Cooperative.Show()
                    Application.DoEvents()
                    ' The typed statement number 4711 must come back in the document as
                    ' "Kontoauszug 4711".
                    Cooperative.TextBoxKontoauszugNr.Text = "4711"
                    Cooperative.OK_Button.PerformClick()
                    Return Cooperative.DialogResult = DialogResult.OK
                End Function)

            Assert.Equal(2, Count)
            Assert.Equal(850, dekodiUniversal.Messenger.LastMessageID)
            Assert.True(File.Exists(Path.Combine(env.DataPath, "SELVEVEL", "5_" & Format(Now, "ddMMyyyy") & ".txt")))
            ' The Word stand-in keeps the visible document as a text file in the temporary folder.
            Dim Fax As FileInfo = New DirectoryInfo(Path.GetTempPath()).GetFiles("Dokument_*.txt").
                Single(Function(Doc) Doc.LastWriteTime >= Started AndAlso File.ReadAllText(Doc.FullName).Contains("Kontoauszug 4711"))
            ' The obligo's company name must appear in the same document.
            Assert.Contains("Muster Factoring", File.ReadAllText(Fax.FullName))
            ' Deleting the document keeps the Single search of later runs from finding two
            ' matches.
            Fax.Delete()
        End Using
    End Sub

    <Fact>
    Public Sub OPExportStopsAtAnIncludedAccountOfAnUnknownObligo()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 0)
            ' Included account 10001 names obligo 7, which the mandate does not have.
            Session.DataSet.tabIncludedAccounts.AddtabIncludedAccountsRow(10001, 7, "Obligo fehlt")
            Dim Page As New frmSELVEVELOps(Session.SELVEVEL.DFBOPs)

            ' The cooperative export asks for its fax data only after writing, so no dialog comes.
            Assert.Equal(-1, Page.ExportOPs(Function(Dlg As Form) False))
            Assert.Equal(859, dekodiUniversal.Messenger.LastMessageID)
            Assert.Empty(Directory.GetFiles(Path.Combine(env.DataPath, "SELVEVEL")))
        End Using
    End Sub

    ''' <summary>A comfort mandate after one OP export, and the balance header that export wrote.</summary>
    Private Shared Function ExportedComfortSession(env As TestEnvironment, ByRef HeaderID As Integer) As clsSELVEVELSession
        Dim Session As clsSELVEVELSession = NewSession(env, 1)
        ' WriteOPsMain runs the OP export without the page and its dialog. For this comfort
        ' mandate it leaves one balance header, whose ID is handed back through ByRef.
        Session.SELVEVEL.DFBOPs.WriteOPsMain()
        HeaderID = Session.DataSet.tabOPExportBalanceHeaders.Single().OPExportBalanceHeaderID
        Return Session
    End Function

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub BalanceExportWritesTheDatevBookingFiles(BookkeepingSystemID As Integer)
        Using env As New TestEnvironment()
            Dim HeaderID As Integer
            Dim Session As clsSELVEVELSession = ExportedComfortSession(env, HeaderID)
            ' An Addison mandate (1) has no DATEV settings to check.
            Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = BookkeepingSystemID
            If BookkeepingSystemID = 1 Then Session.MandateSettings.MandateSettingsRow.DatevProgFolder = ""
            Dim Page As New frmDFBOPExportBalanceHeaders(Session.SELVEVEL.DFBOPExportBalanceHeaders)

            ' ExportBalance returns 2 for the two OPs, writes ED00001 and EV01 into the balance
            ' folder in either case, and stores 2.3.2026 as the header's value date.
            Assert.Equal(2, Page.ExportBalance(HeaderID, New Date(2026, 3, 2)))
            Assert.True(File.Exists(Path.Combine(env.DataPath, "Ausgleich", "ED00001")))
            Assert.True(File.Exists(Path.Combine(env.DataPath, "Ausgleich", "EV01")))
            Assert.Equal(New Date(2026, 3, 2), Session.DataSet.tabOPExportBalanceHeaders.Single().OpExportBalanceValueDate)
        End Using
    End Sub

    <Fact>
    Public Sub BalanceExportRefusesAForeignCurrencyObligo()
        Using env As New TestEnvironment()
            Dim HeaderID As Integer
            Dim Session As clsSELVEVELSession = ExportedComfortSession(env, HeaderID)
            ' With the only obligo switched to USD, the balance export returns -1 with message 857
            ' and writes no file.
            Session.DataSet.tabSELVEVELObligos.Single().CurrencyCode = "USD"
            Dim Page As New frmDFBOPExportBalanceHeaders(Session.SELVEVEL.DFBOPExportBalanceHeaders)

            Assert.Equal(-1, Page.ExportBalance(HeaderID, New Date(2026, 3, 2)))
            Assert.Equal(857, dekodiUniversal.Messenger.LastMessageID)
            Assert.Empty(Directory.GetFiles(Path.Combine(env.DataPath, "Ausgleich")))
        End Using
    End Sub

    <Fact>
    Public Sub IncludedAccountsAreReadFromACSVFile()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            ' A second obligo is added so that the CSV row 20001;2 refers to an existing one.
            Session.DataSet.tabSELVEVELObligos.AddtabSELVEVELObligosRow(2, "EUR", "Zweites Obligo", 1361, New Date(2000, 1, 1), New Date(2050, 12, 31))
            Dim CSV As String = Path.Combine(env.DataPath, "Konten.csv")
            ' The header must read KtoNr;ObligoNr;Beschreibung. Both rows are taken, the import
            ' returns 2 with message 855, and account 20001 keeps obligo 2.
            File.WriteAllLines(CSV, {"KtoNr;ObligoNr;Beschreibung", "10001;1;Inland", "20001;2;Ausland"}, Text.Encoding.GetEncoding(1252))
            Dim Page As New frmIncludedAccounts(Session.IncludedAccounts)

            Assert.Equal(2, Page.ImportIncludedAccountsCSV(CSV))
            Assert.Equal(855, dekodiUniversal.Messenger.LastMessageID)
            Assert.Equal(2, Session.DataSet.tabIncludedAccounts.Single(Function(Account) Account.IncludedAccountNo = 20001).SELVEVELObligoNr)
        End Using
    End Sub

    <Fact>
    Public Sub IncludedAccountsCSVWithAWrongHeaderIsRefused()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim CSV As String = Path.Combine(env.DataPath, "Konten.csv")
            ' The header names differ from those the import expects. The file is refused with -1
            ' and message 799, and no account is added.
            File.WriteAllLines(CSV, {"Konto;Obligo;Text", "10001;1;Inland"})
            Dim Page As New frmIncludedAccounts(Session.IncludedAccounts)

            Assert.Equal(-1, Page.ImportIncludedAccountsCSV(CSV))
            Assert.Equal(799, dekodiUniversal.Messenger.LastMessageID)
            Assert.Empty(Session.DataSet.tabIncludedAccounts)
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAnObligoDeletesItsDebtorsAndIncludedAccounts()
        Using env As New TestEnvironment()
            Dim HeaderID As Integer
            Dim Session As clsSELVEVELSession = ExportedComfortSession(env, HeaderID)
            With Session.DataSet
                ' Obligo 2 has an included account and a debtor, both numbered 20001. Account
                ' 10001 stays with obligo 1.
                .tabSELVEVELObligos.AddtabSELVEVELObligosRow(2, "EUR", "Zweites Obligo", 1361, New Date(2000, 1, 1), New Date(2050, 12, 31))
                .tabIncludedAccounts.AddtabIncludedAccountsRow(10001, 1, "Inland")
                .tabIncludedAccounts.AddtabIncludedAccountsRow(20001, 2, "Ausland")
                AddDebtor(Session, 20001, 2)
                ' As read from the mandate file.
                .AcceptChanges()
            End With
            Dim Page As New frmSELVEVELObligos(Session.SELVEVEL.SELVEVELObligos)
            Using Host As Form = Shown(Page)
                ' After the delete of the last row the grid moves into its empty new row.
                Page.DataGridview1.CurrentCell = Page.DataGridview1.Rows(1).Cells("SELVEVELCompanyName")
                ' DeleteObligo(2) must return True. Only obligo 1 remains, and debtor 20001 and
                ' account 20001 go with obligo 2.
                Assert.True(Page.DeleteObligo(2))
            End Using

            Assert.Equal(1, Session.DataSet.tabSELVEVELObligos.Single().SELVEVELObligoNr)
            Assert.Empty(Session.DataSet.tabSELVEVELDebtors)
            ' IncludedAccountsView is the list the page shows, so the deleted account must be gone
            ' from it too.
            Assert.Equal(10001, Session.IncludedAccounts.IncludedAccountsView.Cast(Of DataRowView).Single()("IncludedAccountNo"))
            ' The two OPs left tabDFBOPs with the earlier export. The balance export of that
            ' header still returns 2, so obligo 1's exported data outlives the deletion.
            Assert.Empty(Session.DataSet.tabDFBOPs)
            Dim Balance As New frmDFBOPExportBalanceHeaders(Session.SELVEVEL.DFBOPExportBalanceHeaders)
            Assert.Equal(2, Balance.ExportBalance(HeaderID, New Date(2026, 3, 2)))
        End Using
    End Sub

    ''' <summary>
    ''' Types a value into a cell of the grid's first row and leaves the cell for another one, as a
    ''' user does, and returns the number of the message the page showed (0 for none).
    ''' </summary>
    Private Shared Function EnterValue(Grid As DataGridView, ColumnName As String, Value As String, LeaveTo As String) As Integer
        ' Resetting to 0 keeps a message from an earlier step from being taken for this one's.
        dekodiUniversal.Messenger.LastMessageID = 0
        Grid.CurrentCell = Grid.Rows(0).Cells(ColumnName)
        ' BeginEdit(True) puts the cell into editing with its text selected. Moving CurrentCell
        ' afterwards commits the typed text and raises the same validation a user leaving the cell
        ' would.
        Grid.BeginEdit(True)
        Grid.EditingControl.Text = Value
        Grid.CurrentCell = Grid.Rows(0).Cells(LeaveTo)
        Return dekodiUniversal.Messenger.LastMessageID
    End Function

    ''' <summary>Shows a page in a window, as the main window does, so its grid is bound.</summary>
    Private Shared Function Shown(Page As Form) As Form
        ' Showing the host and the page and then pumping messages completes the data binding
        ' before the grid is used. The caller disposes the host through Using.
        Dim Host As New Form()
        Host.Controls.Add(Page)
        Host.Show()
        Page.Show()
        Application.DoEvents()
        Return Host
    End Function

    <Fact>
    Public Sub ObligoEditsAreCheckedWithTheCodesMessages()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Page As New frmSELVEVELObligos(Session.SELVEVEL.SELVEVELObligos)
            Using Host As Form = Shown(Page)
                Dim Grid As DataGridView = Page.DataGridview1
                ' An empty company name and an obligo number beyond 9999 are refused.
                Assert.Equal(650, EnterValue(Grid, "SELVEVELCompanyName", "", "OPTo"))
                Grid.CancelEdit()
                ' 10000 is the first number beyond the four-digit maximum of 9999 and gives 646.
                Assert.Equal(646, EnterValue(Grid, "SELVEVELObligoNr", "10000", "OPTo"))
                Grid.CancelEdit()
                ' A valid name gives no message and reaches the single obligo row.
                Assert.Equal(0, EnterValue(Grid, "SELVEVELCompanyName", "Neue Firma", "OPTo"))
                Assert.Equal("Neue Firma", Session.DataSet.tabSELVEVELObligos.Single().SELVEVELCompanyName)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DebtorLimitTypedIntoTheGridIsChecked()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Debtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = AddDebtor(Session, 10001, 1)
            ' The seconds and the day/month order make the check below meaningful: shown as
            ' 05.12.2026 09:30, the date must come back as 5 December and not 12 May, with the
            ' seconds dropped.
            Debtor.LastExportDate = New Date(2026, 12, 5, 9, 30, 15)
            AddDebtor(Session, 10002, 1)
            Dim Page As New frmSELVEVELDebtors(Session.SELVEVEL.SELVEVELDebtors)
            Using Host As Form = Shown(Page)
                Dim Grid As DataGridView = Page.DataGridview1
                ' Removing the filter puts both debtors in the grid, so row 1 exists.
                Page.ToolStripButtonRemoveFilter.PerformClick()
                ' A limit below 1000 is refused, and leaving the row marks it as faulty.
                Assert.Equal(53, EnterValue(Grid, "LimitWunsch", "500", "LimitUeberwachung"))
                Grid.CurrentCell = Grid.Rows(1).Cells("LimitWunsch")
                Assert.True(Debtor.HasErrors)
                ' The corrected value clears the mark.
                Assert.Equal(0, EnterValue(Grid, "LimitWunsch", "6000", "LimitUeberwachung"))
                Assert.False(Debtor.HasErrors)
                ' Leaving the valid row goes to the row chosen and keeps the shown export date,
                ' read with the German day and month.
                Grid.CurrentCell = Grid.Rows(1).Cells("LimitWunsch")
                Assert.Equal(1, Grid.CurrentCell.RowIndex)
                Assert.Equal(New Date(2026, 12, 5, 9, 30, 0), Debtor.LastExportDate)
                ' The row check still runs: a monitored limit above the desired one gives 716.
                EnterValue(Grid, "LimitWunsch", "8000", "LimitUeberwachung")
                EnterValue(Grid, "LimitUeberwachung", "9000", "LimitWunsch")
                Grid.CurrentCell = Grid.Rows(1).Cells("LimitWunsch")
                Assert.Equal(716, dekodiUniversal.Messenger.LastMessageID)
                ' The row not yet exported, left again and again, keeps its empty export date.
                Assert.Equal(New Date, Session.DataSet.tabSELVEVELDebtors.Single(Function(d) d.KtoNr = 10002).LastExportDate)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EnteringTheLastRowOfAReadOnlyListAddsNoRow()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 0)
            ' The list is opened on the empty tabDatevOP.
            Dim Page As New frmDatevOPs(Session.Datev.DatevOps, False, 0, "")
            Using Host As Form = Shown(Page)
                ' The empty list shows only its empty last row.
                Page.DataGridview1.CurrentCell = Page.DataGridview1.Rows(0).Cells("OPKtoNr")
            End Using
            ' Moving into the empty last row of the read-only list must not add a row to
            ' tabDatevOP.
            Assert.Empty(Session.DataSet.tabDatevOP)
        End Using
    End Sub

    <Fact>
    Public Sub AnAccountTypedIntoTheNewRowIsAddedOnce()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Page As New frmRevenueAccounts(Session.RevenueAccounts)
            Using Host As Form = Shown(Page)
                ' The empty list shows only the new row.
                Assert.Equal(0, EnterValue(Page.DataGridview1, "RevAccountNo", "5000", "Description"))
                Assert.Equal(5000, Session.DataSet.tabRevenueAccounts.Single().RevAccountNo)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SentOPEditsAreCheckedWithTheCodesMessages()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            ' The first OP, R1, is marked as sent, so the sent-OPs page has a row to edit.
            Session.SELVEVEL.DFBOPs.SetOPSended(Session.DataSet.tabDFBOPs.First().ID)
            Dim Page As New frmDFBOPsSended(Session.SELVEVEL.DFBOPsSended)
            Using Host As Form = Shown(Page)
                Dim Grid As DataGridView = Page.DataGridview1
                ' An empty document number and a debtor outside the mandate's number range.
                Assert.Equal(710, EnterValue(Grid, "Beleg_Nr_Original", "", "Description"))
                Grid.CancelEdit()
                Assert.Equal(708, EnterValue(Grid, "DebitorenKontoNr", "99", "Description"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SchemaOfTheSessionDataSetIsWrittenToAFile()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Schema As String = Path.Combine(env.DataPath, "Session.xsd")
            ' The functions page is created with the converter behind the session. The written XSD
            ' must list the table tabDFBOPsSended.
            Using Functions As New frmInternalFunctions(Session.Parent)
                Functions.WriteDataSetSchema(Session.DataSet, Schema)
            End Using
            Assert.Contains("tabDFBOPsSended", File.ReadAllText(Schema))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsPageShowsTheCodesMessageForAnEmptyField()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 0)
            Dim Page As New frmDatevSettings(Session.Datev.DatevSettings)
            Using Host As Form = Shown(Page)
                ' The refused value also marks the field with the page's error icon.
                Page.txtDatevBeraterNo.Text = ""
                ' ValidateChildren raises the Validating events as leaving the field would, and
                ' the empty Berater number gives 35.
                Page.ValidateChildren()
                Assert.Equal(35, dekodiUniversal.Messenger.LastMessageID)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddisonSettingsPageShowsTheCodesMessageAlsoWhenShownAgain()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Page As New frmAddisonSettings(Session.Addison.AddisonSettings)
            Using Host As Form = Shown(Page)
                ' The check runs on two visits, with a Hide and Show in between, so the message
                ' 694 for a missing import folder must also come after the page is shown again.
                For Visit As Integer = 1 To 2
                    dekodiUniversal.Messenger.LastMessageID = 0
                    Page.txtAddisonImportFolder.Text = Path.Combine(env.DataPath, "fehlt")
                    Page.ValidateChildren()
                    Assert.Equal(694, dekodiUniversal.Messenger.LastMessageID)
                    ' The user visits another page and comes back.
                    Page.Hide()
                    Page.Show()
                Next
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickOnAnOPShowsTheImportedOPsOfItsDebtor()
        Using env As New TestEnvironment()
            Dim Converter As clsSELVEVELBase = env.NewConverter()
            Converter.CreateMandate(5, "Datev-Mandant")
            Dim Session As clsSELVEVELSession = Converter.Session
            ' Two OPs are imported: R1 of 10001 and a copy for 10002. Replace changes only the
            ' leading account field. Only 10001 has a debtor line.
            DatevImportTests.WriteDatevData(env, Session, {DatevImportTests.OPInRange, DatevImportTests.OPInRange.Replace("10001;", "10002;")}, {DatevImportTests.DebtorInRange})
            Session.Datev.DatevReader.Read()
            ' One DFB OP R1 of 10001 is added, so the page has a first row to double-click.
            AddOP(Session, "R1", 119D, "-")
            Dim Page As New frmSELVEVELOps(Session.SELVEVEL.DFBOPs)
            Using Host As Form = Shown(Page)
                ' OnCellDoubleClick is protected, so it is called through reflection on cell 0,0,
                ' as a user's double-click would.
                GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(Page.DataGridview1, {New DataGridViewCellEventArgs(0, 0)})
                Application.DoEvents()
                Dim View As frmDatevOPs = Application.OpenForms.OfType(Of frmDatevOPs).Single()
                ' The opened list is titled with account 10001, holds only that account's one
                ' imported OP, and has R1 selected.
                Assert.Equal("Datev-OP-Anzeige Kto-Nr.: 10001", View.Text)
                Assert.Equal({"R1"}, View.DataGridview1.SelectedRows.Cast(Of DataGridViewRow).Select(Function(Row) Row.Cells("RGNr").Value.ToString))
                Assert.Equal(1, CType(View.DataGridview1.DataSource, DataView).Count)
                ' Escape, passed through the protected OnKeyDown, must close and dispose the list.
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(View, {New KeyEventArgs(Keys.Escape)})
                Assert.True(View.IsDisposed)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub NotTransferableDatevDebtorsPageHidesItsRareColumns()
        Using env As New TestEnvironment()
            Dim Session As clsSELVEVELSession = NewSession(env, 0)
            Dim Page As New frmDatevDebtorsNotSellable(Session.Datev.DatevDebtorsNotSellable)
            Using Host As Form = Shown(Page)
                ' The column NationalKZ must be hidden on this page.
                Assert.False(Page.DataGridview1.Columns("NationalKZ").Visible)
            End Using
        End Using
    End Sub

End Class
