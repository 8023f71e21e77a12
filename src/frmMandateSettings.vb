' Edits one mandate's settings in a borderless form that fills its host container, binding each
' text box, combo box and check box to the mandate's settings row so that edits are written
' straight into that row. Validation runs through the mandate settings object, first over the
' whole form each time the form becomes visible, then field by field as focus leaves a control.
' Validating events and the bookkeeping-system change prompt only run while the form is visible.
' Path and mandate-number controls are locked in ASP mode, and the factoring type decides which
' export options stay editable.
Imports System.ComponentModel
Imports ixnoviaUniversal

Friend Class frmMandateSettings
    Private WithEvents _MandateSettings As clsMandateSettings = Nothing
    Private _Converter As clsSELVEVELBase = Nothing
    Private _ErrorProvider As ErrorProvider = Nothing
    Private _Messenger As Messenger = Nothing
    ''' <summary>
    ''' Gates field validation and the bookkeeping-change prompt; set True only once the form is
    ''' visible and False again when it is hidden.
    ''' </summary>
    Private _DoValidateEvents As Boolean = False
    ''' <summary>
    ''' Lets the first Shown or VisibleChanged event count as visible whatever the Visible property
    ''' reports at that moment.
    ''' </summary>
    Private _HasShown As Boolean = False


    Friend Sub New(MandateSettings As clsMandateSettings)
        Me.InitializeComponent()
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = FormBorderStyle.None

        _MandateSettings = MandateSettings
        ' The converter is the mandate settings' grandparent; it supplies the shared data set,
        ' messenger, general settings and the ASP mode events.
        _Converter = _MandateSettings.Parent.Parent
        _Messenger = _Converter.Messenger

        _ErrorProvider = New System.Windows.Forms.ErrorProvider()
        ' Never blinking keeps the error icons steady (a blink rate of 0 throws on Mono).
        _ErrorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink

        ' Both ASP events go to the same handler, because ShowControls reads the current mode
        ' itself; the handlers are removed again in the Closing handler.
        AddHandler _Converter.ASPModusActivated, AddressOf Me.ShowControls
        AddHandler _Converter.ASPModusDeactivated, AddressOf Me.ShowControls

        Me.SetDataBindings()

    End Sub

    Private Sub SetDataBindings()
        Dim Binding As Windows.Forms.Binding = Nothing

        With txtBoxMandateName.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "MandateName")
        End With
        With txtBoxMandateNo.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "MandateNo")
        End With

        With Me.ComboBoxBookkeepingSystem
            .DataSource = _Converter.DataSet.tabBookkeepingSystems
            .DisplayMember = "BookkeepingSystemName"
            .ValueMember = "BookkeepingSystemID"

            .DataBindings.Clear()
            .DataBindings.Add("SelectedValue", _MandateSettings.MandateSettingsRow, "BookkeepingSystemID")

        End With


        With Me.ComboBoxFactoringyType
            .DataSource = _Converter.DataSet.tabSELVEVELFactoringTypes
            .DisplayMember = "SELVEVELFactoringTypeName"
            .ValueMember = "SELVEVELFactoringTypeID"

            .DataBindings.Clear()
            .DataBindings.Add("SelectedValue", _MandateSettings.MandateSettingsRow, "SELVEVELFactoringTypeID")

        End With

        ' An explicit Binding is built here because the start date needs formatting: with
        ' dd.MM.yyyy, day 5 of month 3 shows as 05.03 followed by the four-digit year.
        Binding = New Windows.Forms.Binding("Text", _MandateSettings.MandateSettingsRow, "SELVEVELFactoringStartDate")
        Binding.FormatString = "dd.MM.yyyy"
        Binding.FormattingEnabled = True
        With TextBoxSELVEVELFactoringStartDate.DataBindings
            .Clear()
            .Add(Binding)
        End With


        With txtSELVEVELExportFolder.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "SELVEVELExportFolder")
        End With

        With txtOPExportBalancesFolder.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "OpExportBalancesFolder")
        End With

        With txtSELVEVELFaxWordTemplateFileName.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "SELVEVELFaxWordTemplateFileName")
        End With

        With txtLastExportOPPresentationListNo.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "LastExportOPPresentationListNo")
        End With

        With txtMandateNamePresentationList.DataBindings
            .Clear()
            .Add("Text", _MandateSettings.MandateSettingsRow, "MandateNamePresentationList")
        End With


        With CheckBoxDeleteOldSELVEVELExportFiles.DataBindings
            .Clear()
            .Add("Checked", _MandateSettings.MandateSettingsRow, "DeleteOldSELVEVELExportFiles")
        End With


        With checkBoxBookStornosAlwaysAsCreditItem.DataBindings
            .Clear()
            .Add("Checked", _MandateSettings.MandateSettingsRow, "BookStornosAlwaysAsCreditItem")
        End With

    End Sub




    Private Sub btnSelectActivFactoringExportFolder_Click(sender As Object, e As EventArgs) Handles btnSelectSELVEVELExportFolder.Click
        Dim FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog = Nothing
        Dim Path As String = txtSELVEVELExportFolder.Text.Trim()

        FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        FolderBrowserDialog.ShowNewFolderButton = False
        ' The dialog starts in the current folder only if the trimmed text names an existing
        ' directory; otherwise it opens at its default location.
        If Path.Length > 0 AndAlso System.IO.Directory.Exists(Path) Then
            FolderBrowserDialog.SelectedPath = Path
        End If

        If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtSELVEVELExportFolder.Text = FolderBrowserDialog.SelectedPath
            ' Focus goes to the text box so that leaving it later raises its Validating event, and
            ' the whole form is revalidated at once to update the error icons.
            txtSELVEVELExportFolder.Focus()
            Me.ValidateForm(Nothing)
        End If

        FolderBrowserDialog.Dispose()

    End Sub

    Private Sub btnSelectOPExportBalancesFolder_Click(sender As Object, e As EventArgs) Handles btnSelectOPExportBalancesFolder.Click
        Dim FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog = Nothing
        Dim Path As String = txtOPExportBalancesFolder.Text.Trim()

        FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        FolderBrowserDialog.ShowNewFolderButton = False
        If Path.Length > 0 AndAlso System.IO.Directory.Exists(Path) Then
            FolderBrowserDialog.SelectedPath = Path
        End If

        If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtOPExportBalancesFolder.Text = FolderBrowserDialog.SelectedPath
            txtOPExportBalancesFolder.Focus()
            Me.ValidateForm(Nothing)
        End If

        FolderBrowserDialog.Dispose()

    End Sub

    Private Sub btnSelectFaxWordTemplate_Click(sender As Object, e As EventArgs) Handles btnSelectFaxWordTemplate.Click
        Dim OpenFileDialog As System.Windows.Forms.OpenFileDialog = Nothing
        Dim FileInfo As System.IO.FileInfo = Nothing
        Dim Path As String = txtSELVEVELFaxWordTemplateFileName.Text.Trim()

        OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        OpenFileDialog.Multiselect = False
        ' Only an existing file sets the starting folder, taken from the file's directory; the
        ' dialog itself is not limited to any file type.
        If Path.Length > 0 AndAlso System.IO.File.Exists(Path) Then
            FileInfo = New System.IO.FileInfo(Path)
            OpenFileDialog.InitialDirectory = FileInfo.DirectoryName
        End If

        If OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtSELVEVELFaxWordTemplateFileName.Text = OpenFileDialog.FileName
            txtSELVEVELFaxWordTemplateFileName.Focus()
            Me.ValidateForm(Nothing)
        End If

        OpenFileDialog.Dispose()
    End Sub

    Private Sub ComboBoxBookkeepingSystem_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxBookkeepingSystem.SelectionChangeCommitted
        If _DoValidateEvents = False Then Exit Sub
        Try
            ' Moving focus away and back raises the combo's Validating event, so a committed
            ' bookkeeping system is checked at once rather than when the user leaves the combo;
            ' any error from this is ignored.
            Me.ComboBoxFactoringyType.Focus()
            Me.ComboBoxBookkeepingSystem.Focus()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shared by the five text boxes and the bookkeeping combo; the fax template, export folder and
    ''' balances folder boxes are also revalidated by their browse buttons.
    ''' </summary>
    Private Sub Text_Or_Combobox_Validating(sender As Object, e As CancelEventArgs) Handles _
        txtBoxMandateName.Validating, txtBoxMandateNo.Validating, txtOPExportBalancesFolder.Validating, txtSELVEVELFaxWordTemplateFileName.Validating, txtSELVEVELExportFolder.Validating, _
        ComboBoxBookkeepingSystem.Validating
        e.Cancel = False
        'Do NOT Cancel, because Check could not be completed wihout DB Settings provided by mandate  !
        If _DoValidateEvents = False Then Exit Sub
        Try
            Me.ValidateField(sender)
        Catch ex As Exception
            ' Only the user's refusal of a bookkeeping change keeps focus on the control; every
            ' other exception is passed on to the caller.
            If TypeOf ex Is clsMandateSettings.BookkeepingChangeAbortedByUserExcpetions Then
                e.Cancel = True
                ' The combo shows the old system again, as Mono's binding writes its value anyway.
                Me.ComboBoxBookkeepingSystem.SelectedValue = _MandateSettings.MandateSettingsRow.BookkeepingSystemID
            Else
                Throw ex
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Runs on Shown and on every VisibleChanged, so hiding and showing the form again revalidates
    ''' everything and reapplies the control states before field validation is switched back on.
    ''' </summary>
    Private Sub frmSettingsCommon_Shown_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim IsVisible As Boolean = True
        If _HasShown = False Then
            _HasShown = True
        Else
            If Me.Visible = False Then
                IsVisible = False
            End If

        End If

        If IsVisible = True Then
            Me.ValidateForm(Nothing)
            Me.ShowControls()
            Me.ShowControls()
            _DoValidateEvents = True
        Else
            _DoValidateEvents = False
        End If
    End Sub

    Private Sub frmMandateSettings_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        RemoveHandler _Converter.ASPModusActivated, AddressOf Me.ShowControls
        RemoveHandler _Converter.ASPModusDeactivated, AddressOf Me.ShowControls
    End Sub

    ''' <summary>
    ''' Starts by locking the mandate number, the three path boxes and their browse buttons, and
    ''' hides the buttons; in ASP mode it stops there, so they stay locked.
    ''' </summary>
    Private Sub ShowControls()
        Me.txtBoxMandateNo.Enabled = False
        Me.txtSELVEVELExportFolder.Enabled = False
        Me.btnSelectSELVEVELExportFolder.Enabled = False
        Me.btnSelectSELVEVELExportFolder.Visible = False

        Me.txtSELVEVELFaxWordTemplateFileName.Enabled = False
        Me.btnSelectFaxWordTemplate.Enabled = False
        Me.btnSelectFaxWordTemplate.Visible = False


        Me.txtOPExportBalancesFolder.Enabled = False
        Me.btnSelectOPExportBalancesFolder.Enabled = False
        Me.btnSelectOPExportBalancesFolder.Visible = False


        If _Converter.GeneralSettings.ASPMode = True Then Exit Sub


        Me.txtBoxMandateNo.Enabled = True
        Me.txtSELVEVELExportFolder.Enabled = True
        Me.btnSelectSELVEVELExportFolder.Enabled = True
        Me.btnSelectSELVEVELExportFolder.Visible = True

        Me.txtSELVEVELFaxWordTemplateFileName.Enabled = True
        Me.btnSelectFaxWordTemplate.Enabled = True
        Me.btnSelectFaxWordTemplate.Visible = True

        Me.txtOPExportBalancesFolder.Enabled = True
        Me.btnSelectOPExportBalancesFolder.Enabled = True
        Me.btnSelectOPExportBalancesFolder.Visible = True

        ' A SelectedValue that cannot be converted leaves -1, and the factoring-specific rules
        ' below are skipped.
        Dim SELVEVELFactoringyTypeID As Integer = -1
        Try
            SELVEVELFactoringyTypeID = System.Convert.ToInt32(Me.ComboBoxFactoringyType.SelectedValue)
        Catch ex As Exception

        End Try


        If SELVEVELFactoringyTypeID = -1 Then
            Exit Sub
        End If

        ' Cooperative locks the balances folder and forces the credit-item check box off and
        ' disabled, while Comfort unlocks them again. Other types keep the state set above, and
        ' since the check box is not reset at the top, only Comfort re-enables it.
        Select Case CType(Me.ComboBoxFactoringyType.SelectedValue, clsSELVEVELBase.SELVEVELFactoringyTypeID)
            Case clsSELVEVELBase.SELVEVELFactoringyTypeID.Cooperative
                Me.txtOPExportBalancesFolder.Enabled = False
                Me.btnSelectOPExportBalancesFolder.Enabled = False

                With Me.checkBoxBookStornosAlwaysAsCreditItem
                    .Checked = False
                    .Enabled = False
                End With

            Case clsSELVEVELBase.SELVEVELFactoringyTypeID.Comfort
                Me.txtOPExportBalancesFolder.Enabled = True
                Me.btnSelectOPExportBalancesFolder.Enabled = True

                Me.checkBoxBookStornosAlwaysAsCreditItem.Enabled = True

        End Select

    End Sub

    Private Sub ComboBoxFactoringyType_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBoxFactoringyType.SelectionChangeCommitted
        ' Reapplies the control states as soon as the user commits a new factoring type, without
        ' waiting for validation.
        Me.ShowControls()
    End Sub


    ''' <summary>
    ''' Walks the control tree depth first, from the form's own controls when given Nothing, and
    ''' passes every control, containers included, to the mandate settings' Validate with the error
    ''' provider and False.
    ''' </summary>
    Private Sub ValidateForm(ByVal Controls As Control.ControlCollection)
        If Controls Is Nothing Then Controls = Me.Controls

        For Each Control As Control In Controls
            _MandateSettings.Validate(Control, _ErrorProvider, False)
            If Control.Controls IsNot Nothing Then
                ValidateForm(Control.Controls)
            End If
        Next Control
    End Sub

    ''' <summary>
    ''' Validates one control with True as the last argument and reports failure when the returned
    ''' MessageID is anything other than -1; the Validating handler ignores this result and reacts
    ''' only to exceptions.
    ''' </summary>
    Private Function ValidateField(ByVal sender As Object) As Boolean
        Dim IsValid As Boolean = True

        If Not sender Is Nothing AndAlso TypeOf sender Is Control Then
            If _MandateSettings.Validate(CType(sender, Control), _ErrorProvider, True).MessageID <> -1 Then
                IsValid = False
            End If
        End If

        Return IsValid

    End Function

    ''' <summary>
    ''' While the form is hidden the change goes ahead without asking; while it is visible the
    ''' change is cancelled unless the user answers Yes to message 670.
    ''' </summary>
    Private Sub _MandateSettings_NotifyBookkeepingSystemChanging(e As clsMandateSettings.NotifyBookkeepingSystemChangedEventArgs) Handles _MandateSettings.NotifyBookkeepingSystemChanging
        If _DoValidateEvents = False Then Exit Sub
        e.Cancel = True
        If _Messenger.Message(670).Show() = MsgBoxResult.Yes Then
            e.Cancel = False
        End If
    End Sub

End Class
