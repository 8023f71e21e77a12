' Hosts the mandate settings as a borderless child form that fills its container, with each
' control data-bound to a column of the settings row. Field checks go through
' clsAddisonSettings.Validate, which marks problems on one shared ErrorProvider. The converter's
' ASP mode events decide whether the import folder can be edited. Validating and Validated
' handlers only act after setup has run on show, and stop while the form is hidden. Closing
' detaches the converter handlers.
Imports System.ComponentModel

Friend Class frmAddisonSettings
#Region " Fields "

    Private _Converter As clsSELVEVELBase
    Private _AddisonSettings As clsAddisonSettings
    Private _ErrorProvider As ErrorProvider
    Private _Messenger As dekodiUniversal.Messenger

    ''' <summary>
    ''' Gates the Validating and Validated handlers: True only after show-time setup has run, and
    ''' set back to False whenever the form becomes hidden.
    ''' </summary>
    Private _DoValidateEvents As Boolean
    ''' <summary>
    ''' Lets the first Shown or VisibleChanged event run setup whatever the current Visible value
    ''' is; later events use Visible instead.
    ''' </summary>
    Private _HasShown As Boolean

#End Region ' Fields

#Region " Constructor "

    ''' <summary>
    ''' Expects AddisonSettings.Parent.Parent.Parent to be the converter. TopLevel must be False
    ''' before the form is added to a parent's Controls collection, because WinForms throws when a
    ''' top-level form is added to a container.
    ''' </summary>
    Friend Sub New(ByVal AddisonSettings As clsAddisonSettings)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

        Me._AddisonSettings = AddisonSettings
        ' The settings' third ancestor is the converter, which supplies the ASP events, the
        ' messenger and the cut direction table.
        Me._Converter = Me._AddisonSettings.Parent.Parent.Parent
        Me._Messenger = Me._AddisonSettings.Parent.Parent.Parent.Messenger

        Me._ErrorProvider = New ErrorProvider()
        ' Never blinking keeps the error icon steady (a blink rate of 0 throws on Mono).
        Me._ErrorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink

        ' Both events go to one handler because ShowFolderControls reads the current ASPMode flag
        ' rather than the event that fired.
        AddHandler Me._Converter.ASPModusActivated, AddressOf ShowFolderControls
        AddHandler Me._Converter.ASPModusDeactivated, AddressOf ShowFolderControls

        ' Bindings are in place before the first show, so the show-time ValidateForm checks values
        ' already loaded from the row.
        SetDataBindings()

    End Sub

#End Region ' Constructor

#Region " Private "

    ''' <summary>
    ''' Each block clears before adding because adding a second binding for the same property
    ''' throws, so this stays safe if it runs again.
    ''' </summary>
    Private Sub SetDataBindings()

        With Me.txtAddisonImportFolder.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "AddisonImportFolder")
        End With

        With Me.txtDebtorsNoCircleStart.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "DebtorsNoCircleStart")
        End With

        With Me.txtDebtorsNoCircleEnd.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "DebtorsNoCircleEnd")
        End With

        With Me.txtSELVEVELDebtorDefaultLimit.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "SELVEVELDebtorDefaultLimit")
        End With

        With Me.txtScontoAccount.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "ScontoAccount")
        End With

        With Me.txtCurrentYear.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "CurrentYear")
        End With

        With Me.chkFitFibuOPNr.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "FitFibuOPNr")
        End With

        With Me.chkUseDebtorsExport.DataBindings
            .Clear()
            ' Only this binding writes to the row on every click (OnPropertyChanged). The others
            ' use the default mode, which writes when the control validates.
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "UseDebtorExport", False, DataSourceUpdateMode.OnPropertyChanged)
        End With

        With Me.chkSetDeleteFlagIfDebtorDoesNotExist.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "SetDeleteFlagIfDebtorDoesNotExist")
        End With

        With Me.chkAutoAcceptDebtorChanges.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "AutoAcceptDebtorDataChanges")
        End With

        With Me.chkSetDueToDate.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "SetDueToDate")
        End With

        With Me.chkUseBookkeepingSystemLimit.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "UseBookkeepingSystemLimit")
        End With

        With Me.chkExportOnlyDebtorsWithOP.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "ExportOnlyDebtorsWithOP")
        End With

        With Me.chkIgnoreForeignCurencies.DataBindings
            .Clear()
            .Add("Checked", Me._AddisonSettings.MandateSettingsRow, "IgnoreForeignCurrencies")
        End With

        With Me.txtExcludeAccountSortierschluessel.DataBindings
            .Clear()
            .Add("Text", Me._AddisonSettings.MandateSettingsRow, "ExcludeAccountSortierschluessel")
        End With

        ' The data source and the display and value members are set before SelectedValue is bound,
        ' so the row's DebtorNoCutDirection matches a table row by its value column.
        Dim newCB As ComboBox = Me.ComboBoxDebtorNoCutDirection
        newCB.DataSource = Me._AddisonSettings.Parent.Parent.Parent.DebtorNoCutDirectionTable
        newCB.DisplayMember = "Description"
        newCB.ValueMember = "DebtorNoCutDirection"
        newCB.DataBindings.Add("SelectedValue", Me._AddisonSettings.MandateSettingsRow, "DebtorNoCutDirection")
    End Sub

#End Region ' Private

#Region " Internal "

    Friend ReadOnly Property LogicObject() As clsAddisonSettings
        Get
            Return Me._AddisonSettings
        End Get
    End Property

#End Region ' Internal

#Region " Events "

    ''' <summary>
    ''' The dialog starts in the typed folder only if that folder exists; otherwise it opens at its
    ''' default. After OK the path goes into the text box, focus is moved there so leaving it later
    ''' validates and pushes the value to the row, and the whole form is revalidated.
    ''' </summary>
    Private Sub btnSelectAddisonImportFolder_Click(sender As Object, e As EventArgs) Handles btnSelectAddisonImportFolder.Click

        Dim fileDialog As New FolderBrowserDialog
        fileDialog.ShowNewFolderButton = False
        Dim Path As String = Me.txtAddisonImportFolder.Text.Trim

        If Path.Length > 0 AndAlso IO.Directory.Exists(Path) = True Then
            fileDialog.SelectedPath = Path
        End If

        If fileDialog.ShowDialog() = DialogResult.OK Then
            Me.txtAddisonImportFolder.Text = fileDialog.SelectedPath
            Me.txtAddisonImportFolder.Focus()
            ValidateForm()
        End If

        fileDialog.Dispose()

    End Sub

    ''' <summary>
    ''' Setup runs on whichever of Shown or VisibleChanged fires first, and again whenever the form
    ''' becomes visible. While the form is hidden, _DoValidateEvents stays False, which turns the
    ''' Validating and Validated handlers into no-ops.
    ''' </summary>
    Private Sub frmSettingsAddison_Shown_Or_VisibleChanged(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged

        ' Example: showing the form raises VisibleChanged first, which runs setup because
        ' _HasShown is False. Shown then runs it again, since Visible is True. Hiding raises
        ' VisibleChanged with Visible False, which only clears _DoValidateEvents.
        Dim DoHandle As Boolean = False
        If (Me._HasShown = False) Then
            DoHandle = True
            Me._HasShown = True
        Else
            DoHandle = Me.Visible
        End If

        If (DoHandle = True) Then

            ' Ignore Foreign Currencies is not yet supported
            Me.chkIgnoreForeignCurencies.Enabled = False

            ValidateForm()
            Me.EnableDebtorControls()
            Me.ShowFolderControls()
            ' Turned on last so the setup calls above run before any field handler reacts.
            Me._DoValidateEvents = True
        Else
            Me._DoValidateEvents = False
        End If

    End Sub

    ''' <summary>
    ''' Removing the handlers stops the converter from holding this form or calling into it after it
    ''' closes.
    ''' </summary>
    Private Sub frmAddisonSettings_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        'dereference the Events
        If Me._Converter IsNot Nothing Then
            RemoveHandler Me._Converter.ASPModusActivated, AddressOf ShowFolderControls
            RemoveHandler Me._Converter.ASPModusDeactivated, AddressOf ShowFolderControls
        End If

    End Sub

    ''' <summary>
    ''' Turning export off clears every dependent value and pushes each one to the row at once with
    ''' WriteValue. Those controls are disabled next, so they would not validate later, and their
    ''' default bindings write only on validation. The sort key text becomes "0".
    ''' </summary>
    Private Sub chkUseDebtorsExport_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseDebtorsExport.CheckedChanged

        If Me.chkUseDebtorsExport.Checked = False Then
            ' Set Dependent Flags to fals
            Me.chkSetDeleteFlagIfDebtorDoesNotExist.Checked = False
            Me.chkSetDeleteFlagIfDebtorDoesNotExist.DataBindings("Checked").WriteValue()
            Me.chkUseBookkeepingSystemLimit.Checked = False
            Me.chkUseBookkeepingSystemLimit.DataBindings("Checked").WriteValue()
            Me.chkExportOnlyDebtorsWithOP.Checked = False
            Me.chkExportOnlyDebtorsWithOP.DataBindings("Checked").WriteValue()
            Me.chkAutoAcceptDebtorChanges.Checked = False
            Me.chkAutoAcceptDebtorChanges.DataBindings("Checked").WriteValue()
            Me.txtExcludeAccountSortierschluessel.Text = "0"
            Me.txtExcludeAccountSortierschluessel.DataBindings("Text").WriteValue()
        End If
        Me.EnableDebtorControls()

    End Sub

    ''' <summary>
    ''' Enables the five export-dependent controls only while debtor export is checked.
    ''' </summary>
    Private Sub EnableDebtorControls()
        Dim Enable As Boolean = False
        If (Me.chkUseDebtorsExport.Checked = True) Then
            Enable = True
        End If

        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Enabled = Enable
        Me.chkUseBookkeepingSystemLimit.Enabled = Enable
        Me.chkAutoAcceptDebtorChanges.Enabled = Enable
        Me.chkExportOnlyDebtorsWithOP.Enabled = Enable
        Me.txtExcludeAccountSortierschluessel.Enabled = Enable
    End Sub

    ''' <summary>
    ''' Starts from the editable state and then locks and hides the folder controls when the general
    ''' settings are in ASP mode. Because it resets first, it gives the right result for both
    ''' activation and deactivation.
    ''' </summary>
    Private Sub ShowFolderControls()
        'Default 
        Me.txtAddisonImportFolder.Enabled = True
        Me.btnSelectAddisonImportFolder.Enabled = True
        Me.btnSelectAddisonImportFolder.Visible = True
        ' ASP Mandate ?
        If (Me._AddisonSettings.Parent.Parent.Parent.GeneralSettings.GeneralSettingsRow.ASPMode = True) Then
            Me.txtAddisonImportFolder.Enabled = False
            Me.btnSelectAddisonImportFolder.Enabled = False
            Me.btnSelectAddisonImportFolder.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Cancel is always False, so focus can leave a field with a bad value. The only feedback is
    ''' the ErrorProvider mark placed by ValidateField.
    ''' </summary>
    Private Sub txt_Validating(sender As Object, e As CancelEventArgs) Handles _
     txtAddisonImportFolder.Validating,
     txtDebtorsNoCircleStart.Validating,
     txtDebtorsNoCircleEnd.Validating,
     txtSELVEVELDebtorDefaultLimit.Validating, txtCurrentYear.Validating,
     txtScontoAccount.Validating

        e.Cancel = False
        If Me._DoValidateEvents = True Then
            Me.ValidateField(sender)
        End If
    End Sub

    ''' <summary>
    ''' After the folder or one of the two number-range bounds is committed, the whole form is
    ''' checked again so marks on the other controls are refreshed.
    ''' </summary>
    Private Sub txt_Validated(sender As Object, e As EventArgs) Handles txtAddisonImportFolder.Validated,
     txtDebtorsNoCircleStart.Validated,
     txtDebtorsNoCircleEnd.Validated

        If Me._DoValidateEvents = True Then
            Me.ValidateForm()
        End If

    End Sub

    ''' <summary>
    ''' Checking the OP-only export option also turns debtor export on, which in turn enables the
    ''' dependent controls.
    ''' </summary>
    Private Sub chkExportOnlyDebtorsWithOP_CheckedChanged(sender As Object, e As EventArgs)
        If Me.chkExportOnlyDebtorsWithOP.Checked = True AndAlso Me.chkUseDebtorsExport.Checked = False Then
            Me.chkUseDebtorsExport.Checked = True
        End If
    End Sub

#End Region ' Events

#Region " Privates "

    ''' <summary>
    ''' Walks the control tree depth-first from the form. Each control, containers included, goes to
    ''' Validate with False as the third argument, and then its children are visited.
    ''' </summary>
    Private Sub ValidateForm(Optional ByVal Controls As Control.ControlCollection = Nothing)

        If (Controls Is Nothing) Then
            Controls = Me.Controls
        End If

        For Each ctl As Control In Controls

            Me._AddisonSettings.Validate(ctl, Me._ErrorProvider, False)

            If (ctl.Controls IsNot Nothing) Then
                Me.ValidateForm(ctl.Controls)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns False when Validate reports a MessageID other than -1, and True when it reports -1
    ''' or when the sender is Nothing or not a Control. It passes True to Validate, unlike the False
    ''' used by ValidateForm.
    ''' </summary>
    Private Function ValidateField(sender As Object) As Boolean

        Dim ReturnValue As Boolean = True

        If (sender IsNot Nothing AndAlso TypeOf sender Is Control) Then

            Dim Control As Control = DirectCast(sender, Control)

            Dim ValidateResult As clsSELVEVELBase.ValidateResult = Me._AddisonSettings.Validate(Control, Me._ErrorProvider, True)
            If (ValidateResult.MessageID <> -1) Then
                ReturnValue = False
            End If


        End If

        Return ReturnValue

    End Function

#End Region ' Privates

End Class
