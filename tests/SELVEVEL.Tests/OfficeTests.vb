Imports SELVEVEL

''' <summary>
''' The two jobs that drive Office: a grid exported to Excel and the Meldungsfax for cooperative
''' factoring made in Word from a template. Both run against the stand-ins for the two programs,
''' which write their output file's path to the console.
''' </summary>
Public Class OfficeTests

    ''' <summary>
    ''' Runs Job with the console captured and returns the last line it wrote (the stand-in's
    ''' output file).
    ''' </summary>
    Private Shared Function OutputFileOf(Job As Action) As String
        ' Console.Out is kept so the Finally can put it back even when Job throws; without that,
        ' every later test would write into this StringWriter.
        Dim OldOut As TextWriter = Console.Out
        Dim Captured As New StringWriter()
        Console.SetOut(Captured)
        Try
            Job()
        Finally
            Console.SetOut(OldOut)
        End Try
        ' Splitting on CR and LF with RemoveEmptyEntries also handles CR LF pairs and a trailing
        ' newline. If Job wrote nothing, Last() throws InvalidOperationException.
        Return Captured.ToString().Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Last()
    End Function

    <Fact>
    Public Sub DebtorGridToExcelWritesVisibleRowsAndColumns()
        ' VB disposes the two resources in reverse order, so the converter is disposed before the
        ' environment deletes the data folder.
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            Converter.CreateMandate(4711, "Muster GmbH")
            Dim Debtor As dtsSELVEVELSession.tabSELVEVELDebtorsRow = Converter.Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow()
            Debtor.KtoNr = 10001
            Debtor.SELVEVELObligoNr = 12
            ' The semicolon in the name is the CSV separator, so the expected output quotes this
            ' field.
            Debtor.Name = "Kunde; Eins GmbH"
            Debtor.NettoTage = 30
            Debtor.LimitWunsch = 5000
            Debtor.LimitUeberwachung = 0
            ' This exports as 05.03.2026 because TestEnvironment sets the de-DE culture.
            Debtor.LastExportDate = New Date(2026, 3, 5)
            ' A reworked row exports as "x" in the Bearbeitet column.
            Debtor.Reworked = True
            Converter.Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(Debtor)

            ' The page is hosted in a shown form and DoEvents runs before the click, so its
            ' controls exist and pending messages are handled first.
            Using Host As New Form(), Page As New frmSELVEVELDebtors(Converter.Session.SELVEVEL.SELVEVELDebtors)
                Host.Controls.Add(Page)
                Host.Show()
                Page.Show()
                Application.DoEvents()

                Dim CsvFile As String = OutputFileOf(Sub() Page.ToolStripButtonExportDebtorsExcel.PerformClick())

                ' The messages are answered automatically by TestEnvironment, which resets
                ' LastMessageID to 0, so 85 is the last message the export raised.
                Assert.Equal(85, dekodiUniversal.Messenger.LastMessageID)
                Dim Csv As String = File.ReadAllText(CsvFile)
                ' The file is deleted before the content is compared, so a failed assertion leaves
                ' no temporary file behind.
                File.Delete(CsvFile)
                ' The page shows its first columns only; header line breaks stay inside quotes.
                Assert.Equal("""Debitor" & vbLf & "Konto-Nr."";""Debitor" & vbLf & "Obligo-Nr."";Name;Ort;""Limitwunsch " & vbLf & "in Währung"";" &
                             """zu überwachendes Limit" & vbLf & "in Währung"";""Letztmals" & vbLf & "übermittelt am"";Beschreibung;Bearbeitet;" &
                             """Bei SELVEVEL" & vbLf & "löschen""" & Environment.NewLine &
                             "10001;12;""Kunde; Eins GmbH"";;5000;0;05.03.2026;;x;" & Environment.NewLine, Csv)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FaxCooperativeFactoringFillsTemplate()
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            Converter.CreateMandate(4711, "Muster GmbH")
            ' Obligo 12 matches the sums row's SELVEVELObligoNr, which is how "Muster Factoring
            ' GmbH" gets into the fax's table.
            Converter.Session.DataSet.tabSELVEVELObligos.AddtabSELVEVELObligosRow(12, "EUR", "Muster Factoring GmbH", 1360, New Date(2000, 1, 1), New Date(2050, 12, 31))
            Dim Sums As dtsSELVEVELSession.tabSELVEVELObligoSumsRow = Converter.Session.DataSet.tabSELVEVELObligoSums.NewtabSELVEVELObligoSumsRow()
            Sums.SELVEVELObligoNr = 12
            Sums.CurrencyCode = "EUR"
            ' Debit (S) and credit (H) counts and amounts each get their own table row, prefixed S
            ' or H.
            Sums.S_Positions = 3
            Sums.H_Positions = 1
            Sums.S_Amount = 1234.5D
            Sums.H_Amount = 12D
            Converter.Session.DataSet.tabSELVEVELObligoSums.AddtabSELVEVELObligoSumsRow(Sums)
            Dim Template As String = Path.Combine(env.DataPath, "Meldungsfax.txt")
            ' KTOAZGNR, KTOAZGDATUM and SCHECKNR are filled from the three arguments, as the first
            ' output line shows, and [[SELVEVEL]] becomes the table.
            File.WriteAllText(Template, "Kontoauszug [[KTOAZGNR]] vom [[KTOAZGDATUM]], Scheck [[SCHECKNR]]" & vbLf & "[[SELVEVEL]]" & vbLf & "Ende" & vbLf)
            Converter.Session.MandateSettings.MandateSettingsRow.SELVEVELFaxWordTemplateFileName = Template

            Dim Fax As String = OutputFileOf(Sub() Assert.True(Converter.Session.SELVEVEL.DFBOPs.CreateSELVEVELFaxCooperativeFactoring("88", "14.12.2026", "S-7")))

            Dim Lines As String() = File.ReadAllLines(Fax)
            File.Delete(Fax)
            Assert.Equal("Kontoauszug 88 vom 14.12.2026, Scheck S-7", Lines(0))
            Assert.Equal("Ende", Lines.Last())
            ' Table rows start with "|", and lines containing "--" are rule lines and are dropped.
            ' Skip(1) discards the empty text before the first pipe, and five trimmed cells are
            ' kept.
            Dim Cells = Lines.Where(Function(L) L.StartsWith("|") AndAlso Not L.Contains("--")).Select(Function(L) L.Split("|"c).Skip(1).Take(5).Select(Function(C) C.Trim()).ToArray()).ToList()
            Assert.Equal({"Obligo-Nr.", "Firma", "Anzahl-", "Betrag", "Währung"}, Cells(0))
            Assert.Equal({"", "", "Posten", "(Soll/Haben)", ""}, Cells(1))
            ' Under de-DE the format "###,###,##0.00" gives 1.234,50 for 1234.5 and 12,00 for 12.
            Assert.Equal({"12", "Muster Factoring GmbH", "S 3", "S " & Format(1234.5D, "###,###,##0.00"), "EUR"}, Cells(2))
            Assert.Equal({"", "", "H 1", "H " & Format(12D, "###,###,##0.00"), "EUR"}, Cells(3))
            ' There are two header lines, then the S and H rows; the obligo number and firm appear
            ' only on the first row of the group.
            Assert.Equal(4, Cells.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FaxTemplateWithoutSELVEVELBookmarkFails()
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            Converter.CreateMandate(4711, "Muster GmbH")
            Dim Template As String = Path.Combine(env.DataPath, "Meldungsfax.txt")
            ' The placeholder is spelled [[Selvevel]], not [[SELVEVEL]], and the call is expected
            ' to fail, so the bookmark match is case-sensitive.
            File.WriteAllText(Template, "Kontoauszug [[KTOAZGNR]]" & vbLf & "[[Selvevel]]" & vbLf)
            Converter.Session.MandateSettings.MandateSettingsRow.SELVEVELFaxWordTemplateFileName = Template

            Dim Failure As clsDFBOPs.CreateFaxException = Nothing
            File.Delete(OutputFileOf(Sub() Failure = Assert.Throws(Of clsDFBOPs.CreateFaxException)(Sub() Converter.Session.SELVEVEL.DFBOPs.CreateSELVEVELFaxCooperativeFactoring("88", "14.12.2026", ""))))

            ' The expected text is message 90 filled in with the template's path.
            Assert.Equal(Converter.Messenger.Message(90).Text(Template), Failure.Message)
        End Using
    End Sub

End Class
