''' <summary>
''' The DATEV import: clsDatevReader runs krexport.exe (the stand-in, copied beside the tests)
''' through Shell, reads the files it writes, and the transformer takes the rows on.
''' </summary>
Public Class DatevImportTests

    ''' <summary>
    ''' Both CSV files are written in Windows code page 1252. Names and texts reach the reader as
    ''' single-byte characters.
    ''' </summary>
    Private Shared ReadOnly _Encoding1252 As Text.Encoding = Text.Encoding.GetEncoding(1252)

    ''' <summary>An open item of account 10001, dated after the factoring start.</summary>
    Friend Const OPInRange As String = "10001;;R1;15012026;14022026;119,00;;;;;;;8400;;;;;;Rechnung R1;;01-2026-1;1"

    ''' <summary>A debtor of account 10001 (obligo 1 in the contact field, 30 due days).</summary>
    Friend Shared ReadOnly DebtorInRange As String = DebtorLine(10001, "Muster GmbH")

    ''' <summary>
    ''' DebtorLine builds 110 fields joined by ";", each an empty quoted text by default. Fixed
    ''' slots are set: account 0, name 1, country 8, VAT id 9, street 15, postcode 17, city 18, 19,
    ''' contact "O=1" at 101, credit limit 0 at 107 and due days 30 at 109. A given Infoinhalt10
    ''' lengthens the line to 146 fields, with the value in the last one.
    ''' </summary>
    Private Shared Function DebtorLine(Account As Integer, Name As String, Optional Infoinhalt10 As String = Nothing) As String
        ' Text fields are quoted as in DATEV's export; the export program fills up the fields after 110.
        Dim Fields As String() = Enumerable.Repeat("""""", 110).ToArray
        Fields(0) = Account.ToString
        Fields(1) = """" & Name & """"
        Fields(8) = """DE"""
        Fields(9) = """123456789"""
        Fields(15) = """Hauptstr. 1"""
        Fields(17) = """10115"""
        Fields(18) = """Berlin"""
        Fields(19) = """D"""
        Fields(101) = """O=1"""
        Fields(107) = "0"
        Fields(109) = "30"
        If Infoinhalt10 IsNot Nothing Then
            ' ReDim Preserve keeps the first 110 values. The new elements 110 to 144 are Nothing,
            ' which String.Join writes as empty fields without quotes.
            ReDim Preserve Fields(145)
            Fields(145) = """" & Infoinhalt10 & """"
        End If
        Return String.Join(";", Fields)
    End Function

    ''' <summary>A new DATEV mandate with the given DATEV data (see <see cref="WriteDatevData"/>).</summary>
    Private Shared Function NewDatevSession(env As TestEnvironment, OPLines As String(), DebtorLines As String()) As SELVEVEL.clsSELVEVELSession
        ' Mandate number 5 becomes part of the folder path WriteDatevData builds from the
        ' session's settings.
        Dim Converter As SELVEVEL.clsSELVEVELBase = env.NewConverter()
        Converter.CreateMandate(5, "Datev-Mandant")
        WriteDatevData(env, Converter.Session, OPLines, DebtorLines)
        Return Converter.Session
    End Function

    ''' <summary>
    ''' Makes a new mandate's session a DATEV mandate (factoring start 01.01.2026, accounts
    ''' 10000–69999, debtor export on, one obligo) whose DATEV data, written here, the stand-in
    ''' finds in the data folder the mandate names.
    ''' </summary>
    Friend Shared Sub WriteDatevData(env As TestEnvironment, Session As SELVEVEL.clsSELVEVELSession, OPLines As String(), DebtorLines As String())
        Dim Settings As SELVEVEL.dtsSELVEVELSession.tabMandateSettingsRow = Session.MandateSettings.MandateSettingsRow

        Dim DatevData As String = Path.Combine(env.DataPath, "DATEV")
        ' The data goes to DATEV\DatevBeraterNo\MandateNo. Changing DatevBeraterNo afterwards
        ' points the reader at a folder without data, which ImportFailsWhenTheExportWritesNoFile
        ' relies on.
        Dim MandantFolder As String = Path.Combine(DatevData, Settings.DatevBeraterNo.ToString, Settings.MandateNo.ToString)
        Directory.CreateDirectory(MandantFolder)
        File.WriteAllLines(Path.Combine(MandantFolder, "OP.csv"), OPLines, _Encoding1252)
        File.WriteAllLines(Path.Combine(MandantFolder, "Debitoren.csv"), DebtorLines, _Encoding1252)

        ' The reader runs its export program from DatevProgFolder, which here is the tests' own
        ' output folder.
        Settings.DatevProgFolder = AppDomain.CurrentDomain.BaseDirectory
        Settings.DatevExportFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "Export")).FullName
        Settings.SELVEVELExportFolder = Directory.CreateDirectory(Path.Combine(env.DataPath, "SELVEVEL")).FullName
        Settings.DatevDataPath = DatevData
        ' With the factoring start on 1.1.2026, an OP dated 15.12.2025, such as R0 below, lies
        ' before it.
        Settings.SELVEVELFactoringStartDate = New Date(2026, 1, 1)
        Settings.UseDebtorExport = True

        ' A single EUR obligo numbered 1 is the one the "O=1" contact field in DebtorLine points
        ' to.
        Dim Obligo As SELVEVEL.dtsSELVEVELSession.tabSELVEVELObligosRow = Session.DataSet.tabSELVEVELObligos.NewtabSELVEVELObligosRow
        Obligo.SELVEVELObligoNr = 1
        Obligo.CurrencyCode = "EUR"
        Session.DataSet.tabSELVEVELObligos.AddtabSELVEVELObligosRow(Obligo)
    End Sub

    <Fact>
    Public Sub ImportReadsTheExportAndTransformsIt()
        Using env As New TestEnvironment()
            ' Of the three OPs, only R1 of account 10001 must remain. R0 is dated before the
            ' factoring start, and account 70001 lies outside 10000–69999, so the debtor line of
            ' 70001 is dropped too.
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env,
                {OPInRange,
                 "10002;;R0;15122025;14012026;50,00;;;;;;;8400;;;;;;vor dem Start;;12-2025-1;2",
                 "70001;;R9;15012026;14022026;80,00;;;;;;;8400;;;;;;ausserhalb;;01-2026-1;3"},
                {DebtorInRange, DebtorLine(70001, "Fremd AG")})
            Dim Reader As SELVEVEL.clsDatevReader = Session.Datev.DatevReader

            ' A MessageID of -1 means the settings passed with no message.
            Assert.Equal(-1, Reader.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Import).MessageID)
            Reader.Read()

            Assert.Equal("R1", Session.DataSet.tabDatevOP.Single().RGNr)
            ' The amount "119,00" is read with a decimal comma, giving 119.
            Assert.Equal(119D, Session.DataSet.tabDatevOP.Single().UmsatzBasisW)
            Assert.Equal(10001, Session.DataSet.tabDatevDebtors.Single().KtoNr)
            Assert.Equal("Import erfolgreich abgeschlossen.", Session.MandateSettings.MandateSettingsRow.LastImportStatus)

            Session.Datev.DatevTransformer.TransformDebtors()
            Session.Datev.DatevTransformer.TransformOPs()

            Assert.Equal("Muster GmbH", Session.DataSet.tabSELVEVELDebtors.Single().Name)
            ' The new debtor's master data has not been sent yet, so its open item waits.
            Assert.Equal("R1", Session.DataSet.tabNotSellableDatevOPs.Single().RGNr)
            Assert.Empty(Session.DataSet.tabDFBOPs)
        End Using
    End Sub

    <Fact>
    Public Sub ImportTakesADebtorWithEmptyTextFields()
        Using env As New TestEnvironment()
            ' No EU VAT id, no contact and no credit limit: DATEV writes these fields empty, without quotes.
            Dim Fields As String() = DebtorInRange.Split(";"c)
            ' Fields 9, 101 and 107 lose their quotes as well as their text. The VAT id must come
            ' out as "", the credit limit as 0, and the debtor must still get obligo 1.
            Fields(9) = ""
            Fields(101) = ""
            Fields(107) = ""
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env, {OPInRange}, {String.Join(";", Fields)})

            Session.Datev.DatevReader.Read()
            Session.Datev.DatevTransformer.TransformDebtors()

            Assert.Equal("", Session.DataSet.tabDatevDebtors.Single().EGUStID)
            Assert.Equal(0, Session.DataSet.tabDatevDebtors.Single().Kreditlimit)
            Assert.Equal("", Session.DataSet.tabSELVEVELDebtors.Single().UStIdentNo)
            Assert.Equal(1, Session.DataSet.tabSELVEVELDebtors.Single().SELVEVELObligoNr)
        End Using
    End Sub

    <Fact>
    Public Sub NotEqualRuleNeedsAValueAndExcludesTheDebtorsItMatches()
        Using env As New TestEnvironment()
            ' Debtor 10001 carries "10" in Infoinhalt10 and 10002 carries "20".
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env, {OPInRange}, {DebtorLine(10001, "Muster GmbH", "10"), DebtorLine(10002, "Fremd AG", "20")})
            With Session.MandateSettings.MandateSettingsRow
                .UseDatevFields = True
                .DatevFieldName = "Infoinhalt10"
                .DatevFieldUseMode = SELVEVEL.clsDatevDebtors.DatevFieldUseMode.Exclude
                .DatevFieldOperator = "ist nicht gleich"
                .DatevFieldValue = ""
            End With
            ' With the Exclude mode and "ist nicht gleich", an empty comparison value is refused
            ' with 796.
            Assert.Equal(796, Session.Datev.DatevSettings.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Import).MessageID)

            ' With the value "10", the rule excludes every debtor whose field differs from "10".
            ' That drops 10002 and keeps only Muster GmbH.
            Session.MandateSettings.MandateSettingsRow.DatevFieldValue = "10"
            Session.Datev.DatevReader.Read()
            Session.Datev.DatevTransformer.TransformDebtors()

            Assert.Equal("Muster GmbH", Session.DataSet.tabSELVEVELDebtors.Single().Name)
        End Using
    End Sub

    <Fact>
    Public Sub IncludedContraAccountOfALaterRowIncludesTheOP()
        Using env As New TestEnvironment()
            ' R1's payment is booked against the bank account 1200, the only included account.
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env,
                {OPInRange, "10001;;R1;15012026;14022026;;19,00;;;;;;1200;;;;;;Zahlung R1;;01-2026-1;2"}, {DebtorInRange})
            ' The arguments are the account number, obligo number and description.
            Session.DataSet.tabIncludedAccounts.AddtabIncludedAccountsRow(1200, 1, "Bank")

            Session.Datev.DatevReader.Read()
            Session.Datev.DatevTransformer.TransformDebtors()
            Session.Datev.DatevTransformer.TransformOPs()

            ' Both lines of R1 are imported, and neither lands among the items refused because
            ' their accounts are not on the included list.
            Assert.Equal(2, Session.DataSet.tabDatevOP.Count)
            Assert.DoesNotContain(Session.DataSet.tabNotSellableDatevOPs, Function(OP) "Konten sind nicht in der Konteneinschlussliste".Equals(OP("Description")))
        End Using
    End Sub

    <Fact>
    Public Sub ImportFailsWhenTheExportWritesNoFile()
        Using env As New TestEnvironment()
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env, {OPInRange}, {DebtorInRange})
            ' A Berater the DATEV data does not know: the export program writes nothing.
            Session.MandateSettings.MandateSettingsRow.DatevBeraterNo = 4711
            Assert.Throws(Of SELVEVEL.clsDatevReader.DatevOpFileNotGeneratedException)(Sub() Session.Datev.DatevReader.Read())
        End Using
    End Sub

    <Fact>
    Public Sub ImportFailsOnAnOPLineWithTooManyFields()
        Using env As New TestEnvironment()
            ' Eighty extra semicolons push the OP line past the field count the reader accepts.
            ' The error message must name the OP file.
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env, {OPInRange & New String(";"c, 80)}, {DebtorInRange})
            Dim ex As Exception = Assert.Throws(Of SELVEVEL.clsDatevReader.DatevCSVLineErrorException)(Sub() Session.Datev.DatevReader.Read())
            Assert.Contains("Datev-Op-Datei", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub ImportFailsOnADebtorLineWithTooManyFields()
        Using env As New TestEnvironment()
            ' One hundred fifty extra semicolons do the same for the debtor line, whose message
            ' must name the debtor master file.
            Dim Session As SELVEVEL.clsSELVEVELSession = NewDatevSession(env, {OPInRange}, {DebtorInRange & New String(";"c, 150)})
            Dim ex As Exception = Assert.Throws(Of SELVEVEL.clsDatevReader.DatevCSVLineErrorException)(Sub() Session.Datev.DatevReader.Read())
            Assert.Contains("Datev-Kundenstamm-Datei", ex.Message)
        End Using
    End Sub

End Class
