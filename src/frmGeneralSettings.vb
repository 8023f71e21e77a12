Imports System.ComponentModel

Friend Class frmGeneralSettings

#Region "LogicObject"

  Private _GeneralSettings As clsGeneralSettings = Nothing
  Private _Messenger As dekodiUniversal.Messenger = Nothing

#End Region 'LogicObject

  Private _ErrorProvider As ErrorProvider = Nothing
  Private _DoValidateEvents As Boolean = False

#Region "Konstruktor"

  Friend Sub New(ByVal LogicObject As clsGeneralSettings)

    MyBase.New()

    InitializeComponent()

    _GeneralSettings = LogicObject
    _Messenger = _GeneralSettings.Parent.Messenger
    ' Accepting here makes the values at opening the baseline, so RejectChanges on Cancel undoes
    ' only the edits made in this dialog.
    _GeneralSettings.GeneralSettingsRow.AcceptChanges()

    _ErrorProvider = New ErrorProvider()
    ' Never blinking keeps the error icon steady (a blink rate of 0 throws on Mono).
    _ErrorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink

    ' Only OK sets OK; Mono keeps this value when the close box is used.
    DialogResult = DialogResult.Cancel

    SetDataBindings()

  End Sub

#End Region 'Konstruktor

#Region "Logicbindungen"

  ''' <summary>
  ''' Bindings are cleared first because adding a second Text binding to the same control throws.
  ''' </summary>
  Private Sub SetDataBindings()

    With txtDekodiWebServicesTimeOut.DataBindings
      .Clear()
      .Add("Text", _GeneralSettings.GeneralSettingsRow, "dekodiWebServicesTimeout")
    End With

    With txtProxyIP.DataBindings
      .Clear()
      .Add("Text", _GeneralSettings.GeneralSettingsRow, "ProxyIP")
    End With

    With txtProxyPort.DataBindings
      .Clear()
      .Add("Text", _GeneralSettings.GeneralSettingsRow, "ProxyPort")
    End With

    With txtProxyUserName.DataBindings
      .Clear()
      .Add("Text", _GeneralSettings.GeneralSettingsRow, "ProxyUserName")
    End With

    With txtProxyPasswort.DataBindings
      .Clear()
      .Add("Text", _GeneralSettings.GeneralSettingsRow, "ProxyPassword")
    End With


  End Sub

#End Region 'Logicbindungen

  Private Sub frmGeneralSettings_Shown(sender As Object, e As EventArgs) Handles Me.Shown

    ' Validation stays off until the form is shown, so no messages pop up while binding and
    ' construction run.
    _DoValidateEvents = True
    CenterToScreen()

    ' Einblendung Datenverzeichnis
    DataBasePath.Text = _GeneralSettings.Parent.DataPath

  End Sub

  Friend ReadOnly Property LogicObject() As clsGeneralSettings
    Get
      Return _GeneralSettings
    End Get
  End Property

  Private Sub txtControls_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtProxyIP.Validating,
    txtProxyUserName.Validating,
    txtProxyPort.Validating,
    txtProxyPasswort.Validating,
    txtDekodiWebServicesTimeOut.Validating

    e.Cancel = False
    Dim DoValidation As Boolean = True

    If _DoValidateEvents = False Then DoValidation = False
    If sender Is Nothing Then DoValidation = False

    If DoValidation Then

      Dim r As clsSELVEVELBase.ValidateResult = _GeneralSettings.Validate(DirectCast(sender, System.Windows.Forms.Control), _ErrorProvider, False)
      ' -1 means valid. Any other ID shows its message and cancels, keeping focus in the field.
      If r.MessageID <> -1 Then
        _Messenger.Message(r.MessageID).Show(r.MsgParams)
        e.Cancel = True
      End If

    End If

  End Sub

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

    ' ValidateChildren also checks fields that never had focus. Any failure keeps the dialog open.
    ' On Mono it does not report a failed field, so the values the bindings wrote are checked too.
    If ValidateChildren() AndAlso _GeneralSettings.Validate(clsSELVEVELBase.ValdiationLevels.Edit).MessageID = -1 Then
      _GeneralSettings.GeneralSettingsRow.AcceptChanges()
      DialogResult = DialogResult.OK
      Close()
    End If

  End Sub

  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

    _GeneralSettings.GeneralSettingsRow.RejectChanges()
    ' Binding again shows the old values, which Mono's validation on closing writes back.
    SetDataBindings()
    DialogResult = DialogResult.Cancel

    Close()

  End Sub

  Private Sub frmGeneralSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    ' Closed without OK, also by the close box: the edits made here are undone as with Abbrechen.
    If DialogResult <> DialogResult.OK Then _GeneralSettings.GeneralSettingsRow.RejectChanges()

  End Sub

End Class
