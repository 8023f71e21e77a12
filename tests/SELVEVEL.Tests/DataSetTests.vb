''' <summary>
''' The typed DataSets: a new mandate's session data saved to its XML file and loaded again with
''' its tables, and the Validate lists that must know every column of the schema.
''' </summary>
Public Class DataSetTests

    <Fact>
    Public Sub NewMandateSessionIsSavedToItsFileAndLoadedAgain()
        Using env As New TestEnvironment()
            Dim Converter As SELVEVEL.clsSELVEVELBase = env.NewConverter()
            Assert.True(Converter.CreateMandate(4711, "Testmandant"))
            Dim MandateID As Integer = Converter.Session.MandateID

            ' Rows added through the generated methods: the value signature of tabKnockAccounts
            ' and a debtor that leaves flags and Name2 to their defaults.
            Converter.Session.DataSet.tabKnockAccounts.AddtabKnockAccountsRow(12345, "Sperrkonto")
            Dim Debtor As SELVEVEL.dtsSELVEVELSession.tabSELVEVELDebtorsRow = Converter.Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow
            Debtor.KtoNr = 10001
            Debtor.Name = "Muster GmbH"
            Converter.Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(Debtor)
            Converter.CloseSession()
            Assert.True(File.Exists(Path.Combine(env.DataPath, MandateID.ToString & ".XML")))

            Converter.OpenMandate(MandateID)
            With Converter.Session.DataSet
                Assert.Equal(Converter.DataBaseVersion, Converter.Session.DataBaseVersion)
                Assert.Equal(1, .tabMandateSettings.Count)
                Assert.Equal(MandateID, .tabMandateSettings(0).MandateID)
                Assert.Equal("Testmandant", .tabMandateSettings(0).MandateName)
                Assert.Equal("Kein Import durchgeführt", .tabMandateSettings(0).LastImportStatus)
                Assert.Equal(Converter.DataSet.tabBookkeepingSystems.Count, .tabBookkeepingSystemsShadow.Count)
                Assert.Equal(Converter.DataSet.tabSELVEVELFactoringTypes.Count, .tabSELVEVELFactoringTypesShadow.Count)
                Assert.Equal(1, .tabKnockAccounts.FindByID(1).ID)
                Assert.Equal(12345, .tabKnockAccounts.FindByID(1).KnockAccountNo)
                Dim Loaded As SELVEVEL.dtsSELVEVELSession.tabSELVEVELDebtorsRow = .tabSELVEVELDebtors.FindByID(1)
                Assert.Equal(10001, Loaded.KtoNr)
                Assert.Equal("", Loaded.Name2)
                Assert.False(Loaded.IsToDelete)
            End With
            Converter.CloseSession()
        End Using
    End Sub

    ''' <summary>
    ''' The Validate methods throw for a column their lists do not know, so every column of the
    ''' schema must be in them (mandate settings for DATEV and Addison, general settings, debtors).
    ''' </summary>
    <Fact>
    Public Sub ValidationListsKnowEveryColumnOfTheSchema()
        Using env As New TestEnvironment()
            Dim Converter As SELVEVEL.clsSELVEVELBase = env.NewConverter()
            Converter.CreateMandate(4711, "Testmandant")
            Dim Session As SELVEVEL.clsSELVEVELSession = Converter.Session
            ' The debtors' logic sets the column defaults of new rows (Reworked among them).
            Dim Debtors As SELVEVEL.clsSELVEVELDebtors = Session.SELVEVEL.SELVEVELDebtors
            Dim Debtor As SELVEVEL.dtsSELVEVELSession.tabSELVEVELDebtorsRow = Session.DataSet.tabSELVEVELDebtors.NewtabSELVEVELDebtorsRow
            Debtor.KtoNr = 10001
            Debtor.Name = "Muster GmbH"
            Session.DataSet.tabSELVEVELDebtors.AddtabSELVEVELDebtorsRow(Debtor)

            Session.MandateSettings.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Import)
            Session.Datev.DatevSettings.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Import)
            Session.Addison.AddisonSettings.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Import)
            Converter.GeneralSettings.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Edit)
            Debtors.Validate(SELVEVEL.clsSELVEVELBase.ValdiationLevels.Edit)
            Converter.CloseSession()
        End Using
    End Sub

End Class
