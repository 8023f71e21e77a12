' A settings page for the DATEV link that is embedded in a host container and binds its text
' boxes, check boxes and combo boxes to the MandateSettingsRow of a clsDatevSettings object. The
' constructor sets up all bindings once; the first show, and each later return to visibility,
' refreshes validation and the enabled state of dependent controls, then turns validation events
' on. While those events are on, leaving a control checks that one field, and certain leaves or
' selection changes re-check the whole control tree, always through clsDatevSettings.Validate and
' one shared ErrorProvider. ASP-mode events from the converter switch the folder controls on or
' off until the form closes.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports dekodiUniversal

Friend Class frmDatevSettings

    ''' <summary>
    ''' Taken from DatevSettings.Parent.Parent. It supplies the ASP-mode events, the month list and
    ''' the cut-direction table.
    ''' </summary>
    Private _Converter As clsSELVEVELBase = Nothing
    ''' <summary>
    ''' The logic object that owns the bound row and decides, through its Validate method, whether a
    ''' control is in error.
    ''' </summary>
    Private _DatevSettings As clsDatevSettings = Nothing
    ''' <summary>
    ''' One provider shared by field and form validation, so both set and clear error icons in the
    ''' same place.
    ''' </summary>
    Private _ErrorProvider As ErrorProvider = Nothing
    Private _Messenger As Messenger = Nothing
    ''' <summary>
    ''' False until the first Shown or VisibleChanged call. That first call always refreshes,
    ''' whatever Visible is at that moment.
    ''' </summary>
    Private _HasShown As Boolean = False
    ''' <summary>
    ''' Gates every Validating, Validated and change handler. It is false during construction,
    ''' during the refresh on show, and while the form is hidden, so binding setup and hidden-state
    ''' changes raise no validation.
    ''' </summary>
    Private _DoValidateEvents As Boolean = False

    Friend Sub New(DatevSettings As clsDatevSettings)

        InitializeComponent()

        ' A non-top-level, borderless, fill-docked form can be placed as a child control inside
        ' another container.
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None

        'Vorbesetzungen
        _DatevSettings = DatevSettings
        ' DatevSettings and its Parent chain must already be set, or this dereference fails before
        ' any binding is made.
        _Converter = DatevSettings.Parent.Parent
        _Messenger = _Converter.Messenger

        _ErrorProvider = New ErrorProvider
        ' Never blinking keeps the error icon steady (a blink rate of 0 throws on Mono).
        _ErrorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink

        ' Both events use the same handler because ShowFolderControls reads the current ASPMode
        ' flag itself. Closing removes both handlers.
        AddHandler _Converter.ASPModusActivated, AddressOf ShowFolderControls
        AddHandler _Converter.ASPModusDeactivated, AddressOf ShowFolderControls

        'Datenbindungen setzen
        SetDataBindings()

    End Sub

    ''' <summary>
    ''' Each text and check box has its bindings cleared before one is added, since a second binding
    ''' to the same property would throw. The combo box bindings are added without clearing, so this
    ''' runs once, from the constructor.
    ''' </summary>
    Private Sub SetDataBindings()
        Dim DataBindings As Windows.Forms.ControlBindingsCollection

        DataBindings = txtDatevProgFolder.DataBindings
        DataBindings.Clear()
        ' With the default update mode, the row receives the text only when the box passes
        ' validation on leave, not on every keystroke.
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "DatevProgFolder")

        DataBindings = txtDatevExportFolder.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "DatevExportFolder")

        DataBindings = txtDatevBeraterNo.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "DatevBeraterNo")

        DataBindings = txtDebtorsNoCircleStart.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "DebtorsNoCircleStart")

        DataBindings = txtDebtorsNoCircleEnd.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "DebtorsNoCircleEnd")

        DataBindings = txtSELVEVELDebtorDefaultLimit.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "SELVEVELDebtorDefaultLimit")

        DataBindings = txtScontoAccount.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "ScontoAccount")

        DataBindings = txtCurrentYear.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "CurrentYear")

        'Datev-Geschäftsjahr-Beginn (hier tagegenau!)
        Dim Binding As Windows.Forms.Binding = New Windows.Forms.Binding("Text", _DatevSettings.MandateSettingsRow, "FinancialYearBeginDay")
        ' FormattingEnabled must be true for FormatString to apply; a stored day of 5 then shows
        ' as "05".
        Binding.FormatString = "00"
        Binding.FormattingEnabled = True
        DataBindings = txtFYBeginDay.DataBindings
        DataBindings.Clear()
        DataBindings.Add(Binding)

        'Neue ComboBox-Listen hier, im Designer funktioniert es gerade nicht so, wie ich will
        With ComboBoxFYBeginMonth
            ' Value and display both use the "No" column, so the box lists month numbers, and 3
            ' displays as "03". SelectedValue writes the chosen number into
            ' FinancialYearBeginMonth.
            .DataSource = _Converter.GetMonthListTable
            .ValueMember = "No"
            .DisplayMember = "No"
            .FormatString = "00"
            .DataBindings.Add("SelectedValue", _DatevSettings.MandateSettingsRow, "FinancialYearBeginMonth")
        End With

        DataBindings = chkFitFibuOPNr.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "FitFibuOPNr")

        DataBindings = chkUseDebtorsExport.DataBindings
        DataBindings.Clear()
        ' Unlike the other check boxes, this one writes to the row as soon as Checked changes. The
        ' row therefore already holds the new state when the Click handler runs.
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "UseDebtorExport", False, DataSourceUpdateMode.OnPropertyChanged)

        DataBindings = chkSetDeleteFlagIfDebtorDoesNotExist.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "SetDeleteFlagIfDebtorDoesNotExist")

        DataBindings = chkSetDueToDate.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "SetDueToDate")

        DataBindings = chkUseBookkeepingSystemLimit.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "UseBookkeepingSystemLimit")

        DataBindings = chkAutoAcceptDebtorChanges.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "AutoAcceptDebtorDataChanges")

        DataBindings = chkExportOnlyDebtorsWithOP.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "ExportOnlyDebtorsWithOP")

        DataBindings = chkIgnoreForeignCurencies.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "IgnoreForeignCurrencies")

        With ComboBoxDebtorNoCutDirection
            .DataSource = _DatevSettings.Parent.Parent.DebtorNoCutDirectionTable
            .DisplayMember = "Description"
            .ValueMember = "DebtorNoCutDirection"
            .DataBindings.Add("SelectedValue", _DatevSettings.MandateSettingsRow, "DebtorNoCutDirection")
        End With

        DataBindings = chkUseDatevFields.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Checked", _DatevSettings.MandateSettingsRow, "UseDatevFields")

        With ComboBoxDatevFieldName
            .DataSource = _DatevSettings.Parent.Datev.DatevDebtors.DatevDebtorOperatableFields
            ' No ValueMember is set, so the list item itself, not a column of it, is stored in
            ' DatevFieldName.
            .DataBindings.Add("SelectedItem", _DatevSettings.MandateSettingsRow, "DatevFieldName")
        End With

        With ComboBoxDatevFieldUseMode
            .DataSource = _DatevSettings.Parent.Datev.DatevDebtors.DatevFieldUseModes
            .DisplayMember = "UseMode"
            .ValueMember = "UseModeID"
            .DataBindings.Add("SelectedValue", _DatevSettings.MandateSettingsRow, "DatevFieldUseMode")
        End With

        With ComboBoxDatevFieldOperator
            .DataSource = _DatevSettings.Parent.Datev.DatevFieldOperators
            .DisplayMember = "OperatorText"
            ' Display and value use the same column, so the stored operator is exactly the text
            ' the user sees.
            .ValueMember = "OperatorText"
            .DataBindings.Add("SelectedValue", _DatevSettings.MandateSettingsRow, "DatevFieldOperator")
        End With

        DataBindings = txtDatevFieldValue.DataBindings
        DataBindings.Clear()
        DataBindings.Add("Text", _DatevSettings.MandateSettingsRow, "DatevFieldValue")

    End Sub

    Friend ReadOnly Property LogicObject As clsDatevSettings
        Get
            Return _DatevSettings
        End Get
    End Property

    ''' <summary>
    ''' The browser opens at the current folder only if the trimmed text is non-empty and the
    ''' directory exists; otherwise it uses its default. After OK, the box gets focus so that
    ''' leaving it raises Validating and pushes the path into the row under the default update mode.
    ''' </summary>
    Private Sub btnSelecDatevProgFolder_Click(sender As Object, e As EventArgs) Handles btnSelecDatevProgFolder.Click
        Dim fbd As FolderBrowserDialog
        Dim CurrentFolder As String

        fbd = New FolderBrowserDialog
        fbd.ShowNewFolderButton = False

        CurrentFolder = txtDatevProgFolder.Text.Trim
        If CurrentFolder.Length > 0 Then
            If Directory.Exists(CurrentFolder) = True Then
                fbd.SelectedPath = CurrentFolder
            End If
        End If

        If fbd.ShowDialog = DialogResult.OK Then
            txtDatevProgFolder.Text = fbd.SelectedPath
            txtDatevProgFolder.Focus()
            ValidateForm(Nothing)
        End If

        fbd.Dispose()

    End Sub

    ''' <summary>
    ''' Same flow as the program-folder button, applied to the export-folder box.
    ''' </summary>
    Private Sub btnSelectDatevExportFolder_Click(sender As Object, e As EventArgs) Handles btnSelectDatevExportFolder.Click
        Dim fbd As FolderBrowserDialog
        Dim CurrentFolder As String

        fbd = New FolderBrowserDialog
        fbd.ShowNewFolderButton = False

        CurrentFolder = txtDatevExportFolder.Text.Trim
        If CurrentFolder.Length > 0 Then
            If Directory.Exists(CurrentFolder) = True Then
                fbd.SelectedPath = CurrentFolder
            End If
        End If

        If fbd.ShowDialog = DialogResult.OK Then
            txtDatevExportFolder.Text = fbd.SelectedPath
            txtDatevExportFolder.Focus()
            ValidateForm(Nothing)
        End If

        fbd.Dispose()

    End Sub

    ''' <summary>
    ''' Click fires after the box has toggled, so Checked already holds the new state. When export
    ''' is switched off, five dependent boxes are cleared and each is written to the row at once
    ''' with WriteValue, since their bindings otherwise update only on validation.
    ''' </summary>
    Private Sub chkUseDebtorsExport_Click(sender As Object, e As EventArgs) Handles chkUseDebtorsExport.Click
        If chkUseDebtorsExport.Checked = False Then
            chkUseBookkeepingSystemLimit.Checked = False
            chkUseBookkeepingSystemLimit.DataBindings("Checked").WriteValue()
            chkSetDeleteFlagIfDebtorDoesNotExist.Checked = False
            chkSetDeleteFlagIfDebtorDoesNotExist.DataBindings("Checked").WriteValue()
            chkExportOnlyDebtorsWithOP.Checked = False
            chkExportOnlyDebtorsWithOP.DataBindings("Checked").WriteValue()
            chkAutoAcceptDebtorChanges.Checked = False
            chkAutoAcceptDebtorChanges.DataBindings("Checked").WriteValue()
            chkUseDatevFields.Checked = False
            chkUseDatevFields.DataBindings("Checked").WriteValue()
        End If

        EnableDebtorControls()
        ShowDatevFieldControls()
    End Sub

    ''' <summary>
    ''' Only the Enabled state follows the export box; this method leaves the dependent values
    ''' untouched.
    ''' </summary>
    Private Sub EnableDebtorControls()
        Dim Enable As Boolean = False

        If chkUseDebtorsExport.Checked = True Then
            Enable = True
        End If
        chkUseBookkeepingSystemLimit.Enabled = Enable
        chkSetDeleteFlagIfDebtorDoesNotExist.Enabled = Enable
        chkAutoAcceptDebtorChanges.Enabled = Enable
        chkExportOnlyDebtorsWithOP.Enabled = Enable

        chkUseDatevFields.Enabled = Enable

    End Sub

    ''' <summary>
    ''' The field group is usable only while the DATEV-fields box is checked.
    ''' </summary>
    Private Sub ShowDatevFieldControls()

        If chkUseDatevFields.Checked = False Then
            GroupBoxDatevFields.Enabled = False
        Else
            GroupBoxDatevFields.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' All folder controls are first reset to enabled and visible, then disabled and hidden if
    ''' ASPMode is true. Either event therefore leaves the controls matching the current flag.
    ''' </summary>
    Private Sub ShowFolderControls()

        txtDatevProgFolder.Enabled = True
        txtDatevExportFolder.Enabled = True
        txtDatevBeraterNo.Enabled = True
        btnSelecDatevProgFolder.Enabled = True
        btnSelecDatevProgFolder.Visible = True
        btnSelectDatevExportFolder.Enabled = True
        btnSelectDatevExportFolder.Visible = True

        If _DatevSettings.Parent.Parent.GeneralSettings.GeneralSettingsRow.ASPMode = True Then
            txtDatevProgFolder.Enabled = False
            txtDatevExportFolder.Enabled = False
            txtDatevBeraterNo.Enabled = False
            btnSelecDatevProgFolder.Enabled = False
            btnSelecDatevProgFolder.Visible = False
            btnSelectDatevExportFolder.Enabled = False
            btnSelectDatevExportFolder.Visible = False

        End If


    End Sub

    ''' <summary>
    ''' Handles both Shown and VisibleChanged. After the first call, a refresh happens only when the
    ''' form becomes visible; hiding only switches the gate off. The gate is opened after the
    ''' refresh, so changes made during the refresh trigger no handlers.
    ''' </summary>
    Private Sub frmDatevSettings_Shown_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim Enable As Boolean

        Enable = False

        If _HasShown = False Then
            Enable = True
            _HasShown = True
        Else
            Enable = Me.Visible
        End If

        If Enable = True Then
            ValidateForm(Nothing)
            EnableDebtorControls()
            ShowFolderControls()
            ShowDatevFieldControls()

            _DoValidateEvents = True
        Else
            _DoValidateEvents = False
        End If

    End Sub

    ''' <summary>
    ''' Detaching here stops the converter from calling into a closed form and from keeping a
    ''' reference to it.
    ''' </summary>
    Private Sub frmDatevSettings_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        RemoveHandler _Converter.ASPModusActivated, AddressOf ShowFolderControls
        RemoveHandler _Converter.ASPModusDeactivated, AddressOf ShowFolderControls
    End Sub

    ''' <summary>
    ''' Cancel is always false, so focus can always leave. A bad value is only marked by the error
    ''' provider; it never blocks the user.
    ''' </summary>
    Private Sub ComboBox_Validating(sender As Object, e As CancelEventArgs) Handles ComboBoxFYBeginMonth.Validating, ComboBoxDebtorNoCutDirection.Validating, ComboBoxDatevFieldUseMode.Validating, ComboBoxDatevFieldName.Validating, ComboBoxDatevFieldOperator.Validating
        e.Cancel = False
        If _DoValidateEvents = True Then
            ValidateField(sender)
        End If
    End Sub

    ''' <summary>
    ''' After a combo box has been left, the whole tree is re-checked, so dependent errors elsewhere
    ''' are updated too.
    ''' </summary>
    Private Sub ComboBox_Validated(sender As Object, e As EventArgs) Handles ComboBoxFYBeginMonth.Validated, ComboBoxDebtorNoCutDirection.Validated, ComboBoxDatevFieldUseMode.Validated, ComboBoxDatevFieldName.Validated, ComboBoxDatevFieldOperator.Validated
        If _DoValidateEvents = True Then
            ValidateForm(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The month box is not in this list; its changes reach form validation only through its
    ''' Validated event.
    ''' </summary>
    Private Sub ComboBox_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxDebtorNoCutDirection.SelectedValueChanged, ComboBoxDatevFieldUseMode.SelectedValueChanged, ComboBoxDatevFieldName.SelectedValueChanged, ComboBoxDatevFieldOperator.SelectedValueChanged
        If _DoValidateEvents = True Then
            ValidateForm(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each listed text box is checked alone when left, with the same never-cancel rule as the
    ''' combo boxes.
    ''' </summary>
    Private Sub txt_Validating(sender As Object, e As CancelEventArgs) Handles txtFYBeginDay.Validating, txtScontoAccount.Validating, txtCurrentYear.Validating, txtDebtorsNoCircleStart.Validating, txtDebtorsNoCircleEnd.Validating, txtSELVEVELDebtorDefaultLimit.Validating, txtDatevProgFolder.Validating, txtDatevExportFolder.Validating, txtDatevBeraterNo.Validating, txtDatevFieldValue.Validating
        e.Cancel = False
        If _DoValidateEvents = True Then
            ValidateField(sender)
        End If
    End Sub

    ''' <summary>
    ''' Only these four boxes re-check the whole form after being left; the others rely on their own
    ''' field check.
    ''' </summary>
    Private Sub txt_Validated(sender As Object, e As EventArgs) Handles txtDebtorsNoCircleStart.Validated, txtDebtorsNoCircleEnd.Validated, txtDatevProgFolder.Validated, txtDatevExportFolder.Validated
        If _DoValidateEvents = True Then
            ValidateForm(Nothing)
        End If
    End Sub

    Private Sub chkUseDebtorsExport_CheckedChanged(sender As Object, e As EventArgs)
        If chkUseDebtorsExport.Checked = False Then
            chkExportOnlyDebtorsWithOP.Checked = False
        End If
    End Sub

    Private Sub chkExportOnlyDebtorsWithOP_CheckedChanged(sender As Object, e As EventArgs)
        If chkExportOnlyDebtorsWithOP.Checked = True Then
            If chkUseDebtorsExport.Checked = False Then
                chkUseDebtorsExport.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The group's enabled state is refreshed even while the gate is closed; only form validation
    ''' depends on the gate.
    ''' </summary>
    Private Sub chkUseDatevFields_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseDatevFields.CheckedChanged
        ShowDatevFieldControls()
        If _DoValidateEvents = True Then
            ValidateForm(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Passing Nothing starts at the form's own controls. Each control, containers included, is
    ''' validated with False as the third argument, then its children are visited depth-first, so
    ''' the whole tree is covered.
    ''' </summary>
    Private Sub ValidateForm(Controls As Control.ControlCollection)
        Dim Child As Control

        If Controls Is Nothing Then
            Controls = Me.Controls
        End If

        For Each Child In Controls

            _DatevSettings.Validate(Child, _ErrorProvider, False)

            If Not Child.Controls Is Nothing Then
                ValidateForm(Child.Controls)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Validates one control with True as the third argument. A MessageID other than -1 means a
    ''' message was raised and gives False; Nothing or a non-Control sender gives True.
    ''' </summary>
    Private Function ValidateField(sender As Object) As Boolean
        Dim Result As Boolean

        'Prüfung der Kontonummern dauert manchmal seeeeehr lange!

        Result = True
        If Not sender Is Nothing Then
            If TypeOf sender Is Control Then
                If _DatevSettings.Validate(DirectCast(sender, Control), _ErrorProvider, True).MessageID <> -1 Then
                    Result = False
                End If
            End If
        End If

        Return Result

    End Function

End Class
