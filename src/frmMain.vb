''' <summary>
''' Main window: starts the converter behind the licence check, hosts the navigation tree with the
''' selected node's form beside it, and offers the commands nothing else starts (mandates, import,
''' general settings, licence, internal functions).
''' </summary>
Friend Class frmMain

    Private _Converter As clsSELVEVELBase = Nothing

    ''' <summary>
    ''' The session the tree was built for; its events rebuild the tree or change the title.
    ''' </summary>
    Private WithEvents _Session As clsSELVEVELSession = Nothing

    ''' <summary>
    ''' A change of the factoring type raises no session event but changes the tree.
    ''' </summary>
    Private WithEvents _MandateSettingsTable As dtsSELVEVELSession.tabMandateSettingsDataTable = Nothing
    Private _BuiltFactoringTypeID As Integer = -1

    ''' <summary>
    ''' The form shown in the content panel, or Nothing.
    ''' </summary>
    Private _ShownForm As Form = Nothing

    ''' <summary>
    ''' Mono's step that does a form's postponed checks, or Nothing on a runtime without it. A box
    ''' left for a control that causes no check, such as a folder button, is checked later; Mono
    ''' keeps that check in the page form itself, so focus moving to the tree does not do it.
    ''' </summary>
    Private Shared ReadOnly _DoPostponedChecks As Reflection.MethodInfo = GetType(ContainerControl).GetMethod("PerformValidation", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

#Region "Start"

    ''' <summary>
    ''' The converter the commands work on. The start fills it; tests set it behind the licence
    ''' check.
    ''' </summary>
    Friend Property Converter As clsSELVEVELBase
        Get
            Return _Converter
        End Get
        Set(value As clsSELVEVELBase)
            _Converter = value
        End Set
    End Property

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Not StartProgram() Then
            ' Closed once the window exists; closing inside Load is not reliable.
            BeginInvoke(New MethodInvoker(AddressOf Close))
            Exit Sub
        End If

        OpenFirstMandate()

    End Sub

    ''' <summary>
    ''' Creates the converter and checks the licence, then applies the ASP mode of the general
    ''' settings. False means the program must end.
    ''' </summary>
    Friend Function StartProgram() As Boolean

        Try
            _Converter = New clsSELVEVELBase()
        Catch ex As Exception
            ' Without the converter there is no Messenger.
            MsgBox("SELVEVEL kann nicht gestartet werden." & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Fehler")
            Return False
        End Try

        If Not CheckLicence() Then Return False

        ApplyASPMode()

        Return True

    End Function

    ''' <summary>
    ''' Sets the ASP mode at start from "ASP-Modus beim Start aktivieren", on or off.
    ''' </summary>
    Friend Sub ApplyASPMode()
        _Converter.GeneralSettings.ASPMode = _Converter.GeneralSettings.GeneralSettingsRow.ActivateASPModeFromStart
    End Sub

    ''' <summary>
    ''' Validates the licence. On failure the user sees the reason and the licence dialog (new
    ''' licence file or bridging code), then it is validated once more; a valid bridging code
    ''' bridges a refusal until its time.
    ''' </summary>
    Private Function CheckLicence() As Boolean

        Dim MsgID As Integer
        Dim MsgParams As String() = {}

        Try
            _Converter.Licence.Validate()
            Return True
        Catch ex As Exception
            MsgID = GetLicenceMessageID(ex, MsgParams)
        End Try

        _Converter.Messenger.Message(MsgID).Show(MsgParams)

        ShowDialogForm(New dlgLicenceInfo(_Converter))

        Try
            _Converter.Licence.Validate()
            Return True
        Catch ex As Exception
            MsgID = GetLicenceMessageID(ex, MsgParams)
        End Try

        If _Converter.ByPassLicencingUntilDateTime > Now Then Return True

        _Converter.Messenger.Message(906).Show(_Converter.Messenger.Message(MsgID).Text(MsgParams))

        Return False

    End Function

    Private Function GetLicenceMessageID(ex As Exception, ByRef MsgParams As String()) As Integer

        MsgParams = {}

        If TypeOf ex Is clsLicencing.LicenceFileDamagedException Then Return 900
        If TypeOf ex Is clsLicencing.NoLicInfoAvailableException Then Return 901
        If TypeOf ex Is clsLicencing.UnknownCustomerException Then Return 903
        If TypeOf ex Is clsLicencing.LicenceDateExceededException Then
            MsgParams = {Format(CType(ex, clsLicencing.LicenceDateExceededException).ExpirationDate, "dd.MM.yyyy")}
            Return 904
        End If
        If TypeOf ex Is clsLicencing.LicenceVersionExceededException Then
            MsgParams = {CType(ex, clsLicencing.LicenceVersionExceededException).ExpirationVersion}
            Return 905
        End If

        ' WebAuthentificationException and anything else: the check itself failed.
        MsgParams = {ex.Message}
        Return 902

    End Function

    ''' <summary>
    ''' Opens the first mandate of the list, or offers to create one when there is none.
    ''' </summary>
    Private Sub OpenFirstMandate()

        If _Converter.DataSet.tabMandateList.Count > 0 Then

            OpenMandate(_Converter.DataSet.tabMandateList.First().MandateID)

        ElseIf _Converter.Messenger.Message(907).Show() = MsgBoxResult.Yes Then

            AskNewMandate()

        End If

    End Sub

    ''' <summary>
    ''' Every modal dialog of the main window is shown here.
    ''' </summary>
    Protected Friend Overridable Sub ShowDialogForm(Dialog As Form)

        Dialog.ShowDialog(Me)
        Dialog.Close()
        Dialog.Dispose()

    End Sub

#End Region 'Start

#Region "Tree"

    ''' <summary>
    ''' Rebuilds the tree for the current session and selects the node of the form shown before,
    ''' else the status page.
    ''' </summary>
    Friend Sub BuildTree()

        Dim ShownFormName As String = "frmInfo"

        If _ShownForm IsNot Nothing AndAlso Not _ShownForm.IsDisposed Then ShownFormName = _ShownForm.Name
        _ShownForm = Nothing

        _Session = _Converter.Session
        _MandateSettingsTable = Nothing

        Tree.Build(_Session)

        If _Session IsNot Nothing Then

            _MandateSettingsTable = _Session.DataSet.tabMandateSettings
            _BuiltFactoringTypeID = _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID

            Dim SelectNode As TreeNode = Tree.GetNode(ShownFormName)
            If SelectNode Is Nothing Then SelectNode = Tree.GetNode("frmInfo")
            Tree.SelectedNode = SelectNode

            SetTitle(_Session.MandateSettings.MandateSettingsRow.MandateNo, _Session.MandateSettings.MandateSettingsRow.MandateName)

        Else

            Me.Text = "SELVEVEL"

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds after the current event: the form that raised it is disposed by the build.
    ''' </summary>
    Private Sub BuildTreeDeferred()

        If IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf BuildTree))
        Else
            BuildTree()
        End If

    End Sub

    Private Sub Tree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles Tree.AfterSelect

        Dim TagInfo As clsMainTreeview.NodeTagInfo = CType(e.Node.Tag, clsMainTreeview.NodeTagInfo)

        If _ShownForm IsNot Nothing AndAlso Not _ShownForm.IsDisposed Then
            ' Done while the page is still shown, so its handlers check the value and it is written.
            If _DoPostponedChecks IsNot Nothing Then _DoPostponedChecks.Invoke(_ShownForm, {_ShownForm, False, New ArrayList, Nothing})
            _ShownForm.Hide()
        End If
        _ShownForm = Nothing

        ' Header nodes have no form and show nothing.
        If TagInfo.Form IsNot Nothing Then

            _ShownForm = TagInfo.Form
            If _ShownForm.Parent IsNot PanelContent Then PanelContent.Controls.Add(_ShownForm)
            _ShownForm.Show()

        End If

    End Sub

    Private Sub _Session_BookkeepingSystemChanged() Handles _Session.BookkeepingSystemChanged

        BuildTreeDeferred()

    End Sub

    Private Sub _Session_UseDebtorsExportChanged() Handles _Session.UseDebtorsExportChanged

        BuildTreeDeferred()

    End Sub

    Private Sub _Session_MandateSettingsChanged(NewMandateNo As Integer, NewMandateName As String) Handles _Session.MandateSettingsChanged

        SetTitle(NewMandateNo, NewMandateName)

    End Sub

    Private Sub _MandateSettingsTable_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs) Handles _MandateSettingsTable.ColumnChanged

        If e.Column.ColumnName = "SELVEVELFactoringTypeID" AndAlso Not IsDBNull(e.ProposedValue) AndAlso CInt(e.ProposedValue) <> _BuiltFactoringTypeID Then

            _BuiltFactoringTypeID = CInt(e.ProposedValue)
            BuildTreeDeferred()

        End If

    End Sub

    Private Sub SetTitle(MandateNo As Integer, MandateName As String)

        Me.Text = "SELVEVEL - " & MandateName & " (" & MandateNo.ToString & ")"

    End Sub

#End Region 'Tree

#Region "Mandates"

    ''' <summary>
    ''' Asks for number and name of a new mandate; Cancel or an empty name ends quietly.
    ''' </summary>
    Private Sub AskNewMandate()

        Dim NoText As String = InputBox("Mandantennummer:", "Neuer Mandant")
        If NoText.Trim = "" Then Exit Sub

        Dim MandateNo As Integer
        If Not Integer.TryParse(NoText.Trim, MandateNo) OrElse MandateNo < 1 OrElse MandateNo > 99999 Then
            _Converter.Messenger.Message(773).Show("1", "99999")
            Exit Sub
        End If

        Dim MandateName As String = InputBox("Mandantenname:", "Neuer Mandant")
        If MandateName.Trim = "" Then Exit Sub

        NewMandate(MandateNo, MandateName.Trim)

    End Sub

    ''' <summary>
    ''' Creates a mandate and opens it. False when the maximum number of mandates is reached or the
    ''' new session cannot start.
    ''' </summary>
    Friend Function NewMandate(MandateNo As Integer, MandateName As String) As Boolean

        Dim Created As Boolean = False

        Tree.Build(Nothing)

        Try
            Created = _Converter.CreateMandate(MandateNo, MandateName)
            If Not Created Then
                _Converter.Messenger.Message(909).Show(_Converter.GeneralSettings.GeneralSettingsRow.MaximumAttempts.ToString)
            End If
        Catch ex As Exception
            ShowSessionError(ex, MandateNo, MandateName)
        End Try

        BuildTree()

        Return Created

    End Function

    ''' <summary>
    ''' Saves and closes the current mandate and opens the other one. False when it cannot be
    ''' opened; then no mandate is open.
    ''' </summary>
    Friend Function OpenMandate(MandateID As Integer) As Boolean

        Dim Opened As Boolean = False

        Tree.Build(Nothing)

        Try
            _Converter.OpenMandate(MandateID)
            Opened = True
        Catch ex As Exception
            With _Converter.DataSet.tabMandateList.FindByMandateID(MandateID)
                ShowSessionError(ex, .MandateNo, .MandateName)
            End With
        End Try

        BuildTree()

        Return Opened

    End Function

    Private Sub ShowSessionError(ex As Exception, MandateNo As Integer, MandateName As String)

        If TypeOf ex Is clsSELVEVELSession.MandateLockedException Then
            _Converter.Messenger.Message(910).Show(MandateNo.ToString, MandateName)
        ElseIf TypeOf ex Is ixnoviaUniversal.xmlDBManager.UserAbortedException Then
            ' Der Benutzer hat das Laden abgebrochen.
        Else
            _Converter.Messenger.Message(911).Show(ex.Message)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the current mandate with all its data after the user confirms.
    ''' </summary>
    Friend Function DeleteMandate() As Boolean

        If _Converter.Session Is Nothing Then
            _Converter.Messenger.Message(913).Show()
            Return False
        End If

        With _Converter.Session.MandateSettings.MandateSettingsRow
            If _Converter.Messenger.Message(912).Show(.MandateNo.ToString, .MandateName) <> MsgBoxResult.Yes Then Return False
        End With

        Tree.Build(Nothing)
        _Converter.DeleteMandate()
        BuildTree()

        Return True

    End Function

    Friend Sub SaveMandate()

        _Converter.Save()

    End Sub

    ''' <summary>
    ''' One entry per mandate of the list; the open one is checked.
    ''' </summary>
    Private Sub FillMandateList(Items As ToolStripItemCollection)

        Items.Clear()

        For Each Mandate As dtsSELVEVELBase.tabMandateListRow In _Converter.DataSet.tabMandateList
            Dim Item As New ToolStripMenuItem(Mandate.MandateNo.ToString & " - " & Mandate.MandateName)
            Item.Tag = Mandate.MandateID
            Item.Checked = _Converter.Session IsNot Nothing AndAlso _Converter.Session.MandateID = Mandate.MandateID
            AddHandler Item.Click, AddressOf MandateListItem_Click
            Items.Add(Item)
        Next

        If Items.Count = 0 Then Items.Add("(kein Mandant vorhanden)").Enabled = False

    End Sub

    Private Sub MandateListItem_Click(sender As Object, e As EventArgs)

        OpenMandate(CInt(CType(sender, ToolStripItem).Tag))

    End Sub

#End Region 'Mandates

#Region "Import"

    ''' <summary>
    ''' Imports and transforms the OPs and debtors of the current mandate from its bookkeeping
    ''' system, shows the data status and saves. False when nothing was imported.
    ''' </summary>
    Friend Function Import() As Boolean

        Dim Session As clsSELVEVELSession = _Converter.Session

        If Session Is Nothing Then
            _Converter.Messenger.Message(913).Show()
            Return False
        End If

        Dim Settings As dtsSELVEVELSession.tabMandateSettingsRow = Session.MandateSettings.MandateSettingsRow
        Dim IsDatev As Boolean = (Settings.BookkeepingSystemID = 0)
        Dim Result As clsSELVEVELBase.ValidateResult

        If IsDatev Then
            Result = Session.Datev.DatevReader.Validate(clsSELVEVELBase.ValdiationLevels.Import)
        Else
            Result = Session.Addison.AddisonReader.Validate(clsSELVEVELBase.ValdiationLevels.Import)
        End If

        If Result.MessageID <> -1 Then
            _Converter.Messenger.Message(Result.MessageID).Show(Result.MsgParams)
            Return False
        End If

        Me.Cursor = Cursors.WaitCursor

        Try

            If IsDatev Then
                With Session.Datev
                    .DatevReader.Read()
                    .DatevTransformer.TransformDebtors()
                    .DatevTransformer.TransformOPs()
                    .DatevTransformer.SyncDebtors()
                    If Settings.UseDebtorExport AndAlso Settings.SetDeleteFlagIfDebtorDoesNotExist Then .DatevTransformer.SyncDebtorsToDelete()
                End With
            Else
                With Session.Addison
                    .AddisonReader.Read()
                    .AddisonTransformer.TransformDebtors()
                    .AddisonTransformer.TransformOPs()
                    .AddisonTransformer.SyncDebtors()
                    If Settings.UseDebtorExport AndAlso Settings.SetDeleteFlagIfDebtorDoesNotExist Then .AddisonTransformer.SyncDebtorsToDelete()
                End With
            End If

        Catch ex As clsDatevReader.ReadAbortedByUserException
            Return False
        Catch ex As clsAddisonReader.ReadAbortedByUserException
            Return False
        Catch ex As clsAddisonReader.AddisonOPFileNotFoundException
            _Converter.Messenger.Message(914).Show(Settings.AddisonImportFolder.TrimEnd("\"c, "/"c) & "\OPExport.csv")
            Return False
        Catch ex As clsAddisonReader.AddisonDebFileNotFoundException
            _Converter.Messenger.Message(914).Show(Settings.AddisonImportFolder.TrimEnd("\"c, "/"c) & "\DebExport.csv")
            Return False
        Catch ex As clsDatevReader.DatevOpFileNotGeneratedException
            _Converter.Messenger.Message(915).Show(Settings.DatevExportFolder.TrimEnd("\"c, "/"c) & "\OPExport.csv")
            Return False
        Catch ex As clsDatevReader.DatevDebKredFileNotGeneratedException
            _Converter.Messenger.Message(915).Show(Settings.DatevExportFolder.TrimEnd("\"c, "/"c) & "\DebKredExport.csv")
            Return False
        Catch ex As Exception
            _Converter.Messenger.Message(916).Show(ex.Message)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ShowDialogForm(New dlgDataStatus(Session, "Die Daten wurden importiert und übernommen."))

        Session.Save(False)

        ' The pages show the new data only when they are built again.
        BuildTree()

        Return True

    End Function

#End Region 'Import

#Region "Dialogs"

    Friend Sub GeneralSettings()

        Dim Dialog As New frmGeneralSettings(_Converter.GeneralSettings)
        ShowDialogForm(Dialog)

        ' Saving the base also hands timeout and proxy to the web services; Abbrechen saves nothing.
        If Dialog.DialogResult = DialogResult.OK Then _Converter.Save()

    End Sub

    Friend Sub LicenceInfo()

        ShowDialogForm(New dlgLicenceInfo(_Converter))

    End Sub

    Friend Sub InternalFunctions()

        ShowDialogForm(New frmInternalFunctions(_Converter))

        BuildTree()
        _Converter.Save()

    End Sub

#End Region 'Dialogs

#Region "Closing"

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        CloseProgram()

    End Sub

    ''' <summary>
    ''' Unloads the tree, saves and closes the session (releasing its lock) and saves the base.
    ''' </summary>
    Friend Sub CloseProgram()

        If _Converter IsNot Nothing Then

            Tree.Unload()
            _Session = Nothing
            _MandateSettingsTable = Nothing
            _Converter.CloseSession()
            _Converter.Save()
            _Converter.Dispose()
            _Converter = Nothing

        End If

    End Sub

#End Region 'Closing

#Region "Menu and toolbar"

    Private Sub MenuMandateNew_Click(sender As Object, e As EventArgs) Handles MenuMandateNew.Click, ToolStripButtonNew.Click
        AskNewMandate()
    End Sub

    Private Sub MenuMandateOpen_DropDownOpening(sender As Object, e As EventArgs) Handles MenuMandateOpen.DropDownOpening, ToolStripButtonOpen.DropDownOpening
        FillMandateList(CType(sender, ToolStripDropDownItem).DropDownItems)
    End Sub

    Private Sub MenuMandateDelete_Click(sender As Object, e As EventArgs) Handles MenuMandateDelete.Click, ToolStripButtonDelete.Click
        DeleteMandate()
    End Sub

    Private Sub MenuMandateSave_Click(sender As Object, e As EventArgs) Handles MenuMandateSave.Click, ToolStripButtonSave.Click
        SaveMandate()
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As EventArgs) Handles MenuExit.Click
        Close()
    End Sub

    Private Sub MenuImport_Click(sender As Object, e As EventArgs) Handles MenuImport.Click, ToolStripButtonImport.Click
        Import()
    End Sub

    Private Sub MenuGeneralSettings_Click(sender As Object, e As EventArgs) Handles MenuGeneralSettings.Click, ToolStripButtonGeneralSettings.Click
        GeneralSettings()
    End Sub

    Private Sub MenuInternalFunctions_Click(sender As Object, e As EventArgs) Handles MenuInternalFunctions.Click
        InternalFunctions()
    End Sub

    Private Sub MenuLicenceInfo_Click(sender As Object, e As EventArgs) Handles MenuLicenceInfo.Click, ToolStripButtonLicenceInfo.Click
        LicenceInfo()
    End Sub

#End Region 'Menu and toolbar

End Class
