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
        Dim Converter As clsSELVEVELBase = env.NewConverter()
        Converter.CreateMandate(5, "Forms-Mandant")
        Dim Session As clsSELVEVELSession = Converter.Session
        With Session.MandateSettings.MandateSettingsRow
            .SELVEVELFactoringTypeID = FactoringTypeID
            .DatevProgFolder = Path.GetDirectoryName(GetType(FormsTests).Assembly.Location)
            .DatevExportFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "Export")).FullName
            .SELVEVELExportFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "SELVEVEL")).FullName
            .OpExportBalancesFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "Ausgleich")).FullName
            .SELVEVELFactoringStartDate = New Date(2026, 1, 1)
        End With
        With Session.DataSet
            .tabSELVEVELObligos.AddtabSELVEVELObligosRow(1, "EUR", "Muster Factoring", 1360, New Date(2000, 1, 1), New Date(2050, 12, 31))
            AddOP(Session, "R1", 119D, "-")
            AddOP(Session, "G1", 19D, "+")
        End With
        Return Session
    End Function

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

    ''' <summary>
    ''' Cancels the windows of Windows Forms itself (the print dialog of the Einreichungsliste) that
    ''' open while Body runs, so the test never waits for a user.
    ''' </summary>
    Private Shared Sub ClosingDialogs(Body As Action)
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
            Dim Session As clsSELVEVELSession = NewSession(env, 1)
            Dim Page As New frmSELVEVELOps(Session.SELVEVEL.DFBOPs)
            Dim Count As Integer = 0
            ClosingDialogs(
                Sub()
                    Count = Page.ExportOPs(
                        Function(Dlg As Form)
                            Dim Comfort As dlgMeldungsfaxKomfortFactoring = DirectCast(Dlg, dlgMeldungsfaxKomfortFactoring)
                            Comfort.Show()
                            Application.DoEvents()
                            ' The dialog proposes the next list number: the first export gives 1.
                            Assert.Equal("1", Comfort.txtNewExportOPPresentationListNo.Text)
                            Comfort.txtNewExportOPPresentationListNo.Text = "7"
                            Comfort.OK_Button.PerformClick()
                            Return Comfort.DialogResult = DialogResult.OK
                        End Function)
                End Sub)

            Assert.Equal(2, Count)
            Dim OPFile As String = Path.Combine(env.DataPath, "SELVEVEL", "5_" & Format(Now, "ddMMyyyy") & ".txt")
            Assert.Equal(2, File.ReadAllLines(OPFile).Length)
            Assert.Equal(7, Session.MandateSettings.MandateSettingsRow.LastExportOPPresentationListNo)
            Assert.Single(Session.DataSet.tabOPExportBalanceHeaders)
        End Using
    End Sub

End Class
