''' <summary>
''' Die typisierten DataSets: die Session-Datenbank eines neuen Mandanten wird in ihre XML-Datei
''' gespeichert und mit ihren Tabellen wieder geladen.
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

End Class
