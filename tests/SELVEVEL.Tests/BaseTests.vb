Imports SELVEVEL

''' <summary>
''' Start-up of the central class on an empty, an existing and an old data folder, and the
''' mandates it keeps (create, open, rename, delete, maximum, lock).
''' </summary>
Public Class BaseTests

    ''' <summary>
    ''' The base file is read back as untyped XML, so the version is checked on what was written to
    ''' disk rather than on the converter's typed DataSet. The first row of tabDataBaseVersion must
    ''' exist, or Rows(0) throws.
    ''' </summary>
    Private Shared Function ReadVersion(FileName As String) As String
        Using Raw As New DataSet
            Raw.ReadXml(FileName)
            Return Raw.Tables("tabDataBaseVersion").Rows(0)("Version").ToString
        End Using
    End Function

    <Fact>
    Public Sub StartOnEmptyFolderCreatesBaseFileWithDefaults()
        ' The folder from TestEnvironment starts empty, so creating the converter alone must write
        ' the base file. It must also seed the default rows: one settings row, two bookkeeping
        ' systems, two factoring types, nine operator entries, and cut direction 1 described as
        ' "von rechts".
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            Dim BaseFile As String = Path.Combine(env.DataPath, clsSELVEVELBase.BaseDataBaseFileName)
            Assert.Equal("18.3.1", ReadVersion(BaseFile))
            With Converter.DataSet
                Assert.Equal(1, .tabGeneralSettings.Rows.Count)
                Assert.Equal(2, .tabBookkeepingSystems.Rows.Count)
                Assert.Equal(2, .tabSELVEVELFactoringTypes.Rows.Count)
                Assert.Equal(9, .tabOperatorInfos.Rows.Count)
                Assert.Equal("von rechts", .tabDebtorNoCutDirections.FindByDebtorNoCutDirection(1).Description)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub StartOnExistingFolderLoadsBaseFile()
        Using env As New TestEnvironment()
            ' The first converter changes MaximumAttempts, creates a mandate and saves before it
            ' is disposed. A second converter on the same folder can only see 7 and "Muster GmbH"
            ' by loading the saved base file.
            Using Converter As clsSELVEVELBase = env.NewConverter()
                Converter.GeneralSettings.GeneralSettingsRow.MaximumAttempts = 7
                ' The first mandate in the list gets MandateID 1, which is the key the second
                ' converter looks it up by. The mandate number 4711 is kept apart from that ID.
                Assert.True(Converter.CreateMandate(4711, "Muster GmbH"))
                Converter.Save()
            End Using
            Using Converter As clsSELVEVELBase = env.NewConverter()
                Assert.Equal(7, Converter.GeneralSettings.GeneralSettingsRow.MaximumAttempts)
                Assert.Equal("Muster GmbH", Converter.DataSet.tabMandateList.FindByMandateID(1).MandateName)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The two rows swap which old exclusion flag is true. ExcludeInfoInhalt10 true must become
    ''' DatevFieldName "Infoinhalt10". ExcludeAccountAnsprechpKund true must become
    ''' "AnsprechpKunde".
    ''' </summary>
    <Theory>
    <InlineData("true", "false", "Infoinhalt10")>
    <InlineData("false", "true", "AnsprechpKunde")>
    Public Sub StartOnOldBaseFileUpdatesBaseAndMandateFiles(ExcludeInfoInhalt10 As String, ExcludeAccountAnsprechpKund As String, DatevFieldName As String)
        Using env As New TestEnvironment()
            ' The base file is written by hand in the 14.4.1 layout. It has no operator,
            ' cut-direction or ASP columns, so the start must bring it to 18.3.1 and fill the new
            ' tables.
            File.WriteAllText(Path.Combine(env.DataPath, clsSELVEVELBase.BaseDataBaseFileName),
                "<dtsSELVEVELBase>" &
                "<tabDataBaseVersion><Version>14.4.1</Version></tabDataBaseVersion>" &
                "<tabMandateList><MandateID>1</MandateID><MandateNo>4711</MandateNo><MandateName>Alt GmbH</MandateName></tabMandateList>" &
                "<tabGeneralSettings><dekodiWebServicesTimeout>30000</dekodiWebServicesTimeout><ProxyIP /><ProxyPort>0</ProxyPort>" &
                "<ProxyUserName /><ProxyPassword /><MaximumAttempts>5</MaximumAttempts></tabGeneralSettings>" &
                "<tabBookkeepingSystems><BookkeepingSystemID>0</BookkeepingSystemID><BookkeepingSystemName>DATEV</BookkeepingSystemName></tabBookkeepingSystems>" &
                "<tabSELVEVELFactoringTypes><SELVEVELFactoringTypeID>0</SELVEVELFactoringTypeID><SELVEVELFactoringTypeName>Koop</SELVEVELFactoringTypeName></tabSELVEVELFactoringTypes>" &
                "</dtsSELVEVELBase>")
            ' The file name 1.XML matches MandateID 1 in the base list. Its due dates are yyyyMMdd
            ' strings, one in January and one in July.
            File.WriteAllText(Path.Combine(env.DataPath, "1.XML"),
                "<dtsSELVEVELSession>" &
                "<tabDataBaseVersion><Version>14.4.1</Version></tabDataBaseVersion>" &
                "<tabMandateSettings><MandateID>1</MandateID><MandateNo>4711</MandateNo><MandateName>Alt GmbH</MandateName>" &
                "<DatevProgFolder /><DatevExportFolder /><DatevBeraterNo>1234</DatevBeraterNo><DebtorsNoCircleStart>10000</DebtorsNoCircleStart><DebtorsNoCircleEnd>69999</DebtorsNoCircleEnd>" &
                "<ScontoAccount>0</ScontoAccount><SELVEVELDebtorDefaultLimit>0</SELVEVELDebtorDefaultLimit><CurrentYear>2014</CurrentYear><ImpersonalAccountLength>4</ImpersonalAccountLength>" &
                "<SELVEVELExportFolder /><UseDebtorExport>true</UseDebtorExport><ExportOnlyDebtorsWithOP>false</ExportOnlyDebtorsWithOP><AutoAcceptDebtorDataChanges>false</AutoAcceptDebtorDataChanges>" &
                "<FitFibuOPNr>false</FitFibuOPNr><IgnoreForeignCurrencies>false</IgnoreForeignCurrencies><BookkeepingSystemID>0</BookkeepingSystemID>" &
                "<SetDeleteFlagIfDebtorDoesNotExist>false</SetDeleteFlagIfDebtorDoesNotExist><UseBookkeepingSystemLimit>false</UseBookkeepingSystemLimit><DeleteOldSELVEVELExportFiles>false</DeleteOldSELVEVELExportFiles>" &
                "<BookStornosAlwaysAsCreditItem>false</BookStornosAlwaysAsCreditItem><ExcludeAccountSortierschluessel>0</ExcludeAccountSortierschluessel><SELVEVELFactoringTypeID>0</SELVEVELFactoringTypeID>" &
                "<ExcludeInfoInhalt10>" & ExcludeInfoInhalt10 & "</ExcludeInfoInhalt10><ExcludeAccountAnsprechpKund>" & ExcludeAccountAnsprechpKund & "</ExcludeAccountAnsprechpKund></tabMandateSettings>" &
                "<tabDatevOP><ID>1</ID><Faelligkeit>20140110</Faelligkeit></tabDatevOP><tabDatevOP><ID>2</ID><Faelligkeit>20140710</Faelligkeit></tabDatevOP>" &
                "</dtsSELVEVELSession>")

            Using Converter As clsSELVEVELBase = env.NewConverter()
                ' The version is read from disk, so the updated base file has already been written
                ' by the time the converter is created. ActivateASPModeFromStart, absent from the
                ' old file, must read as False.
                Assert.Equal("18.3.1", ReadVersion(Path.Combine(env.DataPath, clsSELVEVELBase.BaseDataBaseFileName)))
                Assert.Equal(9, Converter.DataSet.tabOperatorInfos.Rows.Count)
                Assert.Equal(2, Converter.DataSet.tabDebtorNoCutDirections.Rows.Count)
                Assert.False(Converter.GeneralSettings.GeneralSettingsRow.ActivateASPModeFromStart)

                ' Opening mandate 1 loads the old session file. After that, the columns it lacked
                ' read SetDueToDate True, DebtorNoCutDirection 1 and FinancialYearBeginMonth 1.
                Converter.OpenMandate(1)
                With Converter.Session.MandateSettings.MandateSettingsRow
                    Assert.Equal(DatevFieldName, .DatevFieldName)
                    Assert.True(.SetDueToDate)
                    Assert.Equal(1, .DebtorNoCutDirection)
                    Assert.Equal(1, .FinancialYearBeginMonth)
                End With
                ' Old due dates keep their day in winter and summer.
                Assert.Equal({New Date(2014, 1, 10), New Date(2014, 7, 10)}, Converter.Session.DataSet.tabDatevOP.Select(Function(OP) OP.Faelligkeit))
                ' The Datev page of the updated mandate opens with the rule's operator chosen, and
                ' an operator the program does not know is reported as 797.
                Dim Page As New frmDatevSettings(Converter.Session.Datev.DatevSettings)
                ' Showing the page binds its combo boxes, so SelectedValue and SelectedItem
                ' reflect the mandate row.
                Page.Show()
                Assert.Equal("ist gleich", Page.ComboBoxDatevFieldOperator.SelectedValue)
                Assert.Equal(DatevFieldName, Page.ComboBoxDatevFieldName.SelectedItem)
                ' "gleich" is not one of the operator texts the page offers. Validating the value
                ' box then reports message 797.
                Converter.Session.MandateSettings.MandateSettingsRow.DatevFieldOperator = "gleich"
                Assert.Equal(797, Converter.Session.Datev.DatevSettings.Validate(Page.txtDatevFieldValue, New ErrorProvider(), False).MessageID)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MandatesAreCreatedOpenedAndRenamed()
        ' Creating a mandate also makes it the current session. After the second create, Session
        ' is mandate 2 with number 200, and mandate 1's file 1.XML is already on disk.
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            Assert.True(Converter.CreateMandate(100, "Erster"))
            Assert.True(Converter.CreateMandate(200, "Zweiter"))
            Assert.Equal(2, Converter.Session.MandateID)
            Assert.Equal(200, Converter.Session.MandateSettings.MandateSettingsRow.MandateNo)
            Assert.True(File.Exists(Path.Combine(env.DataPath, "1.XML")))

            ' Reopening mandate 1 switches the session. An edit of MandateName on the settings
            ' row, closed with EndEdit, is enough to change the name in the base's tabMandateList
            ' as well.
            Converter.OpenMandate(1)
            With Converter.Session.MandateSettings.MandateSettingsRow
                Assert.Equal("Erster", .MandateName)
                .BeginEdit()
                .MandateName = "Erster neu"
                .EndEdit()
            End With
            Assert.Equal("Erster neu", Converter.DataSet.tabMandateList.FindByMandateID(1).MandateName)
        End Using
    End Sub

    <Fact>
    Public Sub DeletedMandateLeavesListAndFolder()
        ' DeleteMandate works on the open session. Afterwards there is no session, MandateID 1 is
        ' gone from the list, and 1.XML is deleted from the folder.
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            Converter.CreateMandate(100, "Erster")
            Converter.DeleteMandate()
            Assert.Null(Converter.Session)
            Assert.Null(Converter.DataSet.tabMandateList.FindByMandateID(1))
            Assert.False(File.Exists(Path.Combine(env.DataPath, "1.XML")))
        End Using
    End Sub

    <Fact>
    Public Sub MandatesAreCappedAtTheMaximum()
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter()
            ' With MaximumAttempts at 1, the second CreateMandate returns False and the mandate
            ' list keeps a single row.
            Converter.GeneralSettings.GeneralSettingsRow.MaximumAttempts = 1
            Assert.True(Converter.CreateMandate(100, "Erster"))
            Assert.False(Converter.CreateMandate(200, "Zweiter"))
            Assert.Equal(1, Converter.DataSet.tabMandateList.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LockedMandateIsRefusedOnSecondOpen()
        ' First keeps mandate 1 open after creating it. A second converter on the same folder must
        ' get MandateLockedException and be left without a session.
        Using env As New TestEnvironment(), First As clsSELVEVELBase = env.NewConverter()
            First.CreateMandate(100, "Erster")
            Using Second As clsSELVEVELBase = env.NewConverter()
                Assert.Throws(Of clsSELVEVELSession.MandateLockedException)(Sub() Second.OpenMandate(1))
                Assert.Null(Second.Session)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MandateOfAnotherVersionIsRefusedAndLeftUnlocked()
        Using env As New TestEnvironment()
            ' First is disposed before the file is edited, so mandate 1 is no longer held open
            ' when Second tries it.
            Using First As clsSELVEVELBase = env.NewConverter()
                First.CreateMandate(100, "Erster")
            End Using
            Dim MandateFile As String = Path.Combine(env.DataPath, "1.XML")
            ' The regex replaces every Version element in the mandate file with 1.0. The file then
            ' no longer matches the converter's version.
            File.WriteAllText(MandateFile, Text.RegularExpressions.Regex.Replace(File.ReadAllText(MandateFile), "<Version>[^<]*</Version>", "<Version>1.0</Version>"))

            Using Second As clsSELVEVELBase = env.NewConverter()
                Assert.Throws(Of clsSELVEVELSession.SessionInitFailedException)(Sub() Second.OpenMandate(1))
                ' The refused open must not leave the lock file, named "1_" plus LockFileName, in
                ' the data folder.
                Assert.False(File.Exists(Path.Combine(env.DataPath, "1_" & Second.LockFileName)))
            End Using
        End Using
    End Sub

End Class
