Imports SELVEVEL

''' <summary>
''' The main window's start and commands: licence refusal at start, mandates, DATEV and Addison import.
''' </summary>
Public Class MainTests

    ''' <summary>
    ''' The main window with its modal dialogs recorded instead of shown.
    ''' </summary>
    Friend Class TestMain
        Inherits frmMain

        ''' <summary>
        ''' Holds the Name of every dialog passed to ShowDialogForm, in call order, so a test can
        ''' assert which modal dialogs a command opened; it keeps growing across commands until a
        ''' test clears it.
        ''' </summary>
        Friend ReadOnly Dialogs As New List(Of String)

        ''' <summary>Shows the dialogs for a test that answers them itself.</summary>
        Friend ShowsDialogs As Boolean = False

        ''' <summary>
        ''' Each modal dialog the window opens through this override is recorded first; unless
        ''' ShowsDialogs is set, it is then disposed without ever being shown, so no test blocks in
        ''' a modal loop waiting for input.
        ''' </summary>
        Protected Overrides Sub ShowDialogForm(Dialog As Form)
            ' The name is added before the branch, so a dialog is listed in Dialogs whether it is
            ' shown or only disposed.
            Dialogs.Add(Dialog.Name)
            If ShowsDialogs Then
                MyBase.ShowDialogForm(Dialog)
            Else
                ' The dialog is disposed unshown, so the calling code carries on without any user
                ' answer from it.
                Dialog.Dispose()
            End If
        End Sub

    End Class

    <Fact>
    Public Sub StartShowsLicenceDialogAndEndsWhenLicenceIsRefused()
        Using env As New TestEnvironment(MsgBoxResult.Ok)
            Using Main As New TestMain()
                ' The licence dialog is recorded but disposed unshown, so it is never accepted,
                ' and the test expects StartProgram to return False with message 906 as the last
                ' one sent.
                Assert.False(Main.StartProgram())
                Assert.Equal({"dlgLicenceInfo"}, Main.Dialogs)
                Assert.Equal(906, dekodiUniversal.Messenger.LastMessageID)
                ' Every test ends with CloseProgram before the Using disposes the window.
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StartSetsASPModeFromTheGeneralSettingOnOrOff()
        Using env As New TestEnvironment()
            Using Main As New TestMain()
                ' The converter from the environment must be assigned before any command, since
                ' every settings and mandate command in these tests goes through Main.Converter.
                Main.Converter = env.NewConverter()
                ' The mode is switched on while the start flag below is off, so the assertion
                ' shows ApplyASPMode follows the flag and not the mode already set.
                Main.Converter.GeneralSettings.ASPMode = True
                ' "ASP-Modus beim Start aktivieren" was unticked in the internal functions.
                Main.Converter.GeneralSettings.GeneralSettingsRow.ActivateASPModeFromStart = False
                Main.ApplyASPMode()
                Assert.False(Main.Converter.GeneralSettings.ASPMode)
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MandatesAreCreatedSwitchedAndDeleted()
        Using env As New TestEnvironment()
            Using Main As New TestMain()
                Main.Converter = env.NewConverter()
                ' A reference to the mandate list table, so its Count reflects later NewMandate
                ' and DeleteMandate calls without being looked up again.
                Dim MandateList As dtsSELVEVELBase.tabMandateListDataTable = Main.Converter.DataSet.tabMandateList

                Assert.True(Main.NewMandate(1, "Datev GmbH"))
                Assert.True(Main.NewMandate(2, "Addison AG"))
                Assert.Equal(2, MandateList.Count)
                ' The settings now hold the second mandate's name, so NewMandate leaves the
                ' mandate it just created open.
                Assert.Equal("Addison AG", Main.Converter.Session.MandateSettings.MandateSettingsRow.MandateName)

                ' MandateID is the key OpenMandate takes and is not the mandate number, so it is
                ' looked up by MandateNo 1.
                Dim FirstID As Integer = MandateList.First(Function(m) m.MandateNo = 1).MandateID
                Assert.True(Main.OpenMandate(FirstID))
                Assert.Equal(FirstID, Main.Converter.Session.MandateID)
                ' The title is the program name, the mandate name and its number in brackets, here
                ' "SELVEVEL - Datev GmbH (1)".
                Assert.Equal("SELVEVEL - Datev GmbH (1)", Main.Text)
                Assert.NotNull(Main.Tree.GetNode("frmInfo"))

                ' DeleteMandate removes the open mandate: the session becomes Nothing, the list
                ' drops to one entry, the file named after the MandateID with ".XML" in DataPath
                ' is gone and the tree is emptied.
                Assert.True(Main.DeleteMandate())
                Assert.Null(Main.Converter.Session)
                Assert.Equal(1, MandateList.Count)
                Assert.False(File.Exists(Path.Combine(env.DataPath, FirstID.ToString & ".XML")))
                Assert.Equal(0, Main.Tree.Nodes.Count)

                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MandateCommandsStopAtLimitLockAndDeclinedDelete()
        Using env As New TestEnvironment()
            Using Main As New TestMain()
                Main.Converter = env.NewConverter()
                ' With MaximumAttempts at 2, two mandates can be created and the third is refused
                ' with message 909, leaving the list at two.
                Main.Converter.GeneralSettings.GeneralSettingsRow.MaximumAttempts = 2
                Main.NewMandate(1, "Eins")
                Main.NewMandate(2, "Zwei")

                Assert.False(Main.NewMandate(3, "Drei"))
                Assert.Equal(909, dekodiUniversal.Messenger.LastMessageID)
                Assert.Equal(2, Main.Converter.DataSet.tabMandateList.Count)

                ' A No answer declines the deletion: DeleteMandate returns False and the session
                ' stays open; Yes is restored for the later steps.
                dekodiUniversal.Messenger.AutoAnswer = MsgBoxResult.No
                Assert.False(Main.DeleteMandate())
                Assert.NotNull(Main.Converter.Session)
                dekodiUniversal.Messenger.AutoAnswer = MsgBoxResult.Yes

                Dim FirstID As Integer = Main.Converter.DataSet.tabMandateList.First(Function(m) m.MandateNo = 1).MandateID
                ' A second converter opens the first mandate before Main does; Main's OpenMandate
                ' then fails with message 910 and leaves Main with no session at all.
                Using Other As clsSELVEVELBase = env.NewConverter()
                    Other.OpenMandate(FirstID)
                    Assert.False(Main.OpenMandate(FirstID))
                    Assert.Equal(910, dekodiUniversal.Messenger.LastMessageID)
                    Assert.Null(Main.Converter.Session)
                End Using

                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DeclinedBookkeepingChangeKeepsTheSystemAndYesSwitchesIt()
        ' The environment starts with No, the answer the first bookkeeping change below receives.
        Using env As New TestEnvironment(MsgBoxResult.No)
            Using Main As New TestMain(), Host As New Form()
                Main.Converter = env.NewConverter()
                Main.NewMandate(5, "Datev-Mandant")
                Dim Row As dtsSELVEVELSession.tabMandateSettingsRow = Main.Converter.Session.MandateSettings.MandateSettingsRow
                ' The tree's page in a window of its own: the main window shows only behind the licence check.
                Dim Page As frmMandateSettings = CType(Main.Tree.GetNode("frmMandateSettings").Tag, clsMainTreeview.NodeTagInfo).Form
                ' A visible host window lets the page's controls really take and lose focus.
                Host.Controls.Add(Page)
                Host.Show()
                Page.Show()
                ' Mimics a user: focus the bookkeeping box, pick value 1, then move focus to
                ' another box so the page acts on the choice as when a user leaves the box.
                Dim PickAddison As Action =
                    Sub()
                        Page.ComboBoxBookkeepingSystem.Focus()
                        Page.ComboBoxBookkeepingSystem.SelectedValue = 1
                        Page.ComboBoxFactoringyType.Focus()
                    End Sub

                PickAddison()
                ' With No answered, the choice is rolled back in both the row and the box, message
                ' 670 is last, and the tree still shows the Datev settings page.
                Assert.Equal(0, Row.BookkeepingSystemID)
                Assert.Equal(0, Page.ComboBoxBookkeepingSystem.SelectedValue)
                Assert.Equal(670, dekodiUniversal.Messenger.LastMessageID)
                Assert.NotNull(Main.Tree.GetNode("frmDatevSettings"))

                dekodiUniversal.Messenger.AutoAnswer = MsgBoxResult.Yes
                PickAddison()
                ' With Yes, the row takes value 1 and the tree is rebuilt with the Addison
                ' settings page.
                Assert.Equal(1, Row.BookkeepingSystemID)
                Assert.NotNull(Main.Tree.GetNode("frmAddisonSettings"))
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GeneralSettingsStayOpenForAWrongValueAndCancelOrCloseBoxSavesNothing()
        Using env As New TestEnvironment()
            ' ShowsDialogs lets GeneralSettings really open its modal dialog; the timer ticks
            ' every 300 ms inside that dialog's message loop and answers it from there.
            Using Main As New TestMain With {.ShowsDialogs = True}, Answerer As New Timer With {.Interval = 300}
                Main.Converter = env.NewConverter()
                ' The base file is saved first, so its text can later prove that neither Cancel
                ' nor the close box wrote anything.
                Main.Converter.Save()
                Dim BaseFile As String = Path.Combine(env.DataPath, "SELVEVEL.XML")
                Dim Saved As String = File.ReadAllText(BaseFile)
                Dim KeptOpen As Boolean = False
                ' Answers the modal dialog: OK with a port beyond 65535, then Abbrechen.
                AddHandler Answerer.Tick,
                    Sub()
                        ' A tick may come before the dialog is open; the handler then returns and
                        ' waits for the next tick.
                        Dim Dialog As frmGeneralSettings = Application.OpenForms.OfType(Of frmGeneralSettings).FirstOrDefault()
                        If Dialog Is Nothing Then Exit Sub
                        ' The timer is stopped before acting, so the dialog is answered by one
                        ' tick only.
                        Answerer.Stop()
                        Try
                            ' 70000 is beyond the 65535 port limit; KeptOpen records whether the
                            ' dialog was still visible right after OK was clicked.
                            Dialog.txtProxyPort.Text = "70000"
                            Dialog.OK_Button.PerformClick()
                            KeptOpen = Dialog.Visible
                            Dialog.Cancel_Button.PerformClick()
                        Finally
                            ' Closes the dialog if it is still open even after an exception, so
                            ' GeneralSettings returns and the test cannot hang in the modal loop.
                            If Dialog.Visible Then Dialog.Close()
                        End Try
                    End Sub
                Answerer.Start()

                ' Blocks until the timer's handler has closed the dialog.
                Main.GeneralSettings()
                Assert.True(KeptOpen)
                ' Message 736 is expected last, ProxyPort stays 0 and the file text is unchanged,
                ' so Cancel kept nothing of the wrong value.
                Assert.Equal(736, dekodiUniversal.Messenger.LastMessageID)
                Assert.Equal(0, Main.Converter.GeneralSettings.GeneralSettingsRow.ProxyPort)
                Assert.Equal(Saved, File.ReadAllText(BaseFile))

                ' A value written to the settings, then the close box: the edit is undone too.
                Using Closer As New Timer With {.Interval = 300}
                    AddHandler Closer.Tick,
                        Sub()
                            Dim Dialog As frmGeneralSettings = Application.OpenForms.OfType(Of frmGeneralSettings).FirstOrDefault()
                            If Dialog Is Nothing Then Exit Sub
                            Closer.Stop()
                            ' ValidateChildren pushes 8080 into the settings before the close box
                            ' is used, so the assertions below show closing undoes an edit already
                            ' written.
                            Dialog.txtProxyPort.Text = "8080"
                            Dialog.ValidateChildren()
                            Dialog.Close()
                        End Sub
                    Closer.Start()
                    Main.GeneralSettings()
                End Using
                Assert.Equal(0, Main.Converter.GeneralSettings.GeneralSettingsRow.ProxyPort)
                Assert.Equal(Saved, File.ReadAllText(BaseFile))
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' An Addison mandate with an obligo, reading from the import folder, and its OP file.
    ''' </summary>
    Private Function NewAddisonMain(env As TestEnvironment) As TestMain
        ' The caller owns the returned window and disposes it, as the tests do with Using.
        Dim Main As New TestMain()
        Main.Converter = env.NewConverter()
        Main.NewMandate(7, "Addison AG")

        Dim ImportFolder As String = Directory.CreateDirectory(Path.Combine(env.DataPath, "Import")).FullName
        Dim ExportFolder As String = Directory.CreateDirectory(Path.Combine(env.DataPath, "Export")).FullName
        Dim Session As clsSELVEVELSession = Main.Converter.Session
        ' Switches the mandate to Addison (value 1) with its import and export folders;
        ' AcceptChanges makes these the row's original values instead of pending edits.
        With Session.MandateSettings.MandateSettingsRow
            .BookkeepingSystemID = 1
            .AddisonImportFolder = ImportFolder
            .SELVEVELExportFolder = ExportFolder
            .AcceptChanges()
        End With
        ' Obligo 4711 in EUR with an OP range from 1900 to 2099, so both invoice dates in the file
        ' below fall inside it.
        Dim Obligo As dtsSELVEVELSession.tabSELVEVELObligosRow = Session.DataSet.tabSELVEVELObligos.NewtabSELVEVELObligosRow
        Obligo.SELVEVELObligoNr = 4711
        Obligo.CurrencyCode = "EUR"
        Obligo.SELVEVELCompanyName = "Addison AG"
        Obligo.OpExportBalancesTransitAccount = 0
        Obligo.OPFrom = New Date(1900, 1, 1)
        Obligo.OPTo = New Date(2099, 12, 31)
        Session.DataSet.tabSELVEVELObligos.AddtabSELVEVELObligosRow(Obligo)
        ' Commits the new obligo row as unchanged data of the session.
        Session.DataSet.AcceptChanges()

        ' Two open items, 119 on account 10001 and 238 on 10002, under a ten-field header; code
        ' page 1252 is used for the umlauts in the header.
        File.WriteAllLines(Path.Combine(ImportFolder, "OPExport.csv"), {
            "Belegdatum;Belegnummer 1;Konto;Gegenkonto;Betrag;Buchungstext;Währungsschlüssel;Währungskurs;Währungsbetrag;Fälligkeitsdatum",
            "2026-11-02;RE1001;10001;8400;119;Rechnung 1001;EUR;0;0;2026-12-02",
            "2026-11-05;RE1002;10002;8400;238;Rechnung 1002;EUR;0;0;2026-12-05"},
            System.Text.Encoding.GetEncoding(1252))
        Return Main
    End Function

    ''' <summary>
    ''' Turns the Addison mandate's debtor export on and writes its debtor file: the header and the given lines.
    ''' </summary>
    Private Shared Sub WriteAddisonDebtors(Session As clsSELVEVELSession, ParamArray Lines As String())
        ' The flag is set together with the file, which goes into the same AddisonImportFolder the
        ' OP file is read from.
        Session.MandateSettings.MandateSettingsRow.UseDebtorExport = True
        ' The header has twelve fields; a line with more is refused, as the test with a semicolon
        ' in a name shows.
        File.WriteAllLines(Path.Combine(Session.MandateSettings.MandateSettingsRow.AddisonImportFolder, "DebExport.csv"),
            {"Kontonummer;Kurzbezeichnung;Langbezeichnung;Name1;Name2;Strasse;Land;PLZ;Ort;UST-IDNummer;Sortierschlüssel1;Kreditlimit"}.Concat(Lines),
            System.Text.Encoding.GetEncoding(1252))
    End Sub

    <Fact>
    Public Sub AddisonImportReadsTransformsShowsStatusAndSaves()
        Using env As New TestEnvironment()
            ' Declared outside the window's Using so the ID survives its disposal for the reopen
            ' check below.
            Dim MandateID As Integer
            Using Main As TestMain = NewAddisonMain(env)
                Dim Data As dtsSELVEVELSession = Main.Converter.Session.DataSet
                MandateID = Main.Converter.Session.MandateID
                ' The tree was rebuilt for the bookkeeping system switched to Addison.
                Assert.NotNull(Main.Tree.GetNode("frmAddisonSettings"))

                ' Import returns True with message 674 last, reads both OP lines, and every row
                ' ends up either in tabDFBOPs or in the not-sellable table, two in all.
                Assert.True(Main.Import())
                Assert.Equal(674, dekodiUniversal.Messenger.LastMessageID)
                Assert.Equal(2, Data.tabAddisonOP.Count)
                Assert.Equal(2, Data.tabDFBOPs.Count + Data.tabNotSellableAddisonOps.Count)
                ' Only the data status dialog was opened by the import.
                Assert.Equal({"dlgDataStatus"}, Main.Dialogs)
                ' The status page counts the Addison rows.
                Dim Info As New frmInfo(Main.Converter.Session)
                Info.Show()
                Assert.Equal("2", Info.txtImportedOPCount.Text)
                Main.CloseProgram()
            End Using

            ' A fresh converter opening the mandate again finds both rows, so the import also
            ' saved them.
            Using Converter As clsSELVEVELBase = env.NewConverter()
                Converter.OpenMandate(MandateID)
                Assert.Equal(2, Converter.Session.DataSet.tabAddisonOP.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddisonDebtorWithErrorsGoesToTheKnockListWithItsOPs()
        Using env As New TestEnvironment()
            Using Main As TestMain = NewAddisonMain(env)
                Dim Session As clsSELVEVELSession = Main.Converter.Session
                ' Debtor 10002 has no place.
                WriteAddisonDebtors(Session, "10001;Muster;Muster GmbH;Muster GmbH;;Hauptstr. 1;D;10115;Berlin;;0;0",
                                    "10002;Beispiel;Beispiel AG;Beispiel AG;;Hauptstr. 2;D;10115;;;0;0")
                Assert.True(Main.Import())
                ' Only debtor 10002 is marked not sellable, and its open items are marked too.
                Assert.Equal(10002, Session.DataSet.tabNotSellableAddisonDebtors.Single().KtoNr)
                Assert.Contains(Session.DataSet.tabNotSellableAddisonOps, Function(OP) OP.OPKtoNr = 10002)

                ' Moving returns the count moved, here 1; after Validate no not-sellable OP of
                ' 10002 remains and the knock list holds that account alone.
                Assert.Equal(1, Session.Addison.AddisonDebtorsNotSellable.MoveNotSellAbleAddisonDebtorsToKnockOutList())
                Session.Addison.AddisonOPsNotSellable.Validate()
                Assert.DoesNotContain(Session.DataSet.tabNotSellableAddisonOps, Function(OP) OP.OPKtoNr = 10002)
                Assert.Equal(10002, Session.DataSet.tabKnockAccounts.Single().KnockAccountNo)
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddisonImportStopsAtADebtorLineWithTooManyFields()
        Using env As New TestEnvironment()
            Using Main As TestMain = NewAddisonMain(env)
                ' A semicolon in the first debtor's name.
                WriteAddisonDebtors(Main.Converter.Session, "10001;Muster;Muster GmbH;Muster; GmbH;;Hauptstr. 1;D;10115;Berlin;;0;0",
                                    "10002;Beispiel;Beispiel AG;Beispiel AG;;Hauptstr. 2;D;10115;Berlin;;0;0")
                Assert.False(Main.Import())
                Assert.Equal(916, dekodiUniversal.Messenger.LastMessageID)
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DatevImportReadsThroughTheExportProgramAndShowsStatus()
        Using env As New TestEnvironment()
            Using Main As New TestMain()
                Main.Converter = env.NewConverter()
                Main.NewMandate(5, "Datev-Mandant")
                Dim Data As dtsSELVEVELSession = Main.Converter.Session.DataSet
                ' Writes one OP and one debtor, both within range, through the helpers of the
                ' DATEV import tests.
                DatevImportTests.WriteDatevData(env, Main.Converter.Session, {DatevImportTests.OPInRange}, {DatevImportTests.DebtorInRange})

                Assert.True(Main.Import())
                ' The single OP R1 is read and also listed among the not-sellable DATEV OPs.
                Assert.Equal("R1", Data.tabDatevOP.Single().RGNr)
                Assert.Equal("Muster GmbH", Data.tabSELVEVELDebtors.Single().Name)
                Assert.Equal("R1", Data.tabNotSellableDatevOPs.Single().RGNr)
                Assert.Equal({"dlgDataStatus"}, Main.Dialogs)
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddisonImportStopsWithoutFileObligosOrConfirmation()
        Using env As New TestEnvironment()
            Using Main As TestMain = NewAddisonMain(env)
                Dim Session As clsSELVEVELSession = Main.Converter.Session
                ' A first import succeeds; Dialogs is then cleared so the end of the test can show
                ' that none of the failing imports opened the status dialog.
                Assert.True(Main.Import())
                Main.Dialogs.Clear()

                dekodiUniversal.Messenger.AutoAnswer = MsgBoxResult.No
                ' With No, the repeated import is declined with 674 last and the two rows from
                ' before are kept.
                Assert.False(Main.Import())
                Assert.Equal(674, dekodiUniversal.Messenger.LastMessageID)
                Assert.Equal(2, Session.DataSet.tabAddisonOP.Count)
                dekodiUniversal.Messenger.AutoAnswer = MsgBoxResult.Yes

                Dim ImportFolder As String = Session.MandateSettings.MandateSettingsRow.AddisonImportFolder
                ' A missing import folder stops the import with 770 and keeps the data; the folder
                ' is restored afterwards.
                Session.MandateSettings.MandateSettingsRow.AddisonImportFolder = Path.Combine(env.DataPath, "fehlt")
                Assert.False(Main.Import())
                Assert.Equal(770, dekodiUniversal.Messenger.LastMessageID)
                Assert.Equal(2, Session.DataSet.tabAddisonOP.Count)
                Session.MandateSettings.MandateSettingsRow.AddisonImportFolder = ImportFolder

                ' Without OPExport.csv the import stops with 914.
                File.Delete(Path.Combine(Session.MandateSettings.MandateSettingsRow.AddisonImportFolder, "OPExport.csv"))
                Assert.False(Main.Import())
                Assert.Equal(914, dekodiUniversal.Messenger.LastMessageID)

                ' With no obligos, and the file still missing, the last message is 782.
                Session.DataSet.tabSELVEVELObligos.Clear()
                Assert.False(Main.Import())
                Assert.Equal(782, dekodiUniversal.Messenger.LastMessageID)

                ' None of the failing imports reached the status dialog.
                Assert.Empty(Main.Dialogs)
                Main.CloseProgram()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PageShownAgainChecksAndWritesItsFirstBoxWhenLeft()
        Using env As New TestEnvironment()
            Using Main As TestMain = NewAddisonMain(env), Host As New Form()
                ' The tree and its panel in a window of their own: the main window shows only behind the licence check.
                Host.Controls.Add(Main.SplitContainerMain)
                Host.Show()
                Dim Page As frmAddisonSettings = CType(Main.Tree.GetNode("frmAddisonSettings").Tag, clsMainTreeview.NodeTagInfo).Form
                ' A click on a node: the tree takes the focus, then the node is selected.
                Dim Click As Action(Of String) =
                    Sub(FormName)
                        Main.Tree.Focus()
                        Main.Tree.SelectedNode = Main.Tree.GetNode(FormName)
                    End Sub
                ' The Addison page is shown, left and shown again, so the checks below run on a
                ' page shown a second time.
                Click("frmAddisonSettings")
                Click("frmMandateSettings")
                Click("frmAddisonSettings")

                Dim Missing As String = Path.Combine(env.DataPath, "fehlt")
                ' A missing folder is typed into the first box; Tab then moves to the folder
                ' button, asserted to be the active control.
                Page.txtAddisonImportFolder.Focus()
                Page.txtAddisonImportFolder.Text = Missing
                ' Tab moves to the folder button, which causes no check.
                Page.SelectNextControl(Page.ActiveControl, True, True, True, True)
                Assert.Same(Page.btnSelectAddisonImportFolder, Page.ActiveControl)
                ' Leaving the page through the tree checks the folder box, with message 694 last,
                ' and the missing path is still written to the settings row.
                Click("frmMandateSettings")
                Assert.Equal(694, dekodiUniversal.Messenger.LastMessageID)
                Assert.Equal(Missing, Main.Converter.Session.MandateSettings.MandateSettingsRow.AddisonImportFolder)
                ' Shown again, the page checks nothing late.
                dekodiUniversal.Messenger.LastMessageID = 0
                Click("frmAddisonSettings")
                Assert.Equal(0, dekodiUniversal.Messenger.LastMessageID)
                Main.CloseProgram()
            End Using
        End Using
    End Sub

End Class
