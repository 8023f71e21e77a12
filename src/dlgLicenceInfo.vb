''' <summary>
''' Shows the customer number and name from the converter's licence and lets the user replace the
''' licence file or enter a temporary bridging code. The constructor fills both labels and leaves
''' them empty if reading the licence throws. A new file goes through the converter's GetNewLicence,
''' which shows its own error messages, so this dialog only updates the labels and confirms when it
''' succeeds. A bridging code is passed to the converter's LicenceBridgingCode property, and each
''' exception type it throws gets its own message. OK or Escape closes the dialog.
''' </summary>
Public Class dlgLicenceInfo
    Dim _Converter As clsSELVEVELBase = Nothing


#Region "Forms"
    Friend Sub New(ByVal Converter As clsSELVEVELBase)

        InitializeComponent()
        ' KeyPreview lets the form's KeyDown handler see Escape even while a control has the
        ' focus.
        Me.KeyPreview = True
        'Zentrieren des Forms
        Me.CenterToScreen()

        _Converter = Converter

        LabelCustomerNameInfo.Text = ""
        LabelCustomerNoInfo.Text = ""

        Try
            LabelCustomerNoInfo.Text = _Converter.Licence.CustomerNo.ToString
            LabelCustomerNameInfo.Text = _Converter.Licence.CustomerName
        Catch ex As Exception
            'Fehler ignorieren

        End Try


    End Sub

#End Region

#Region "Process"
    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.Close()
    End Sub

    Private Sub dlgLicenceInfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

#End Region

#Region "MenueAdvanced"
    Private Sub ToolStripButtonReadLicenceFile_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButtonReadLicenceFile.Click

        Dim Fileselect As New OpenFileDialog

        ' In ASP mode the licence file cannot be replaced, so message 792 is shown and nothing is
        ' changed.
        If _Converter.GeneralSettings.ASPMode Then

            _Converter.Messenger.Message(792).Show()

            Exit Sub

        End If

        Fileselect.Multiselect = False
        Fileselect.CheckFileExists = True

        Fileselect.Filter = "Lizenzdatei | *.LIC"


        If Fileselect.ShowDialog = Windows.Forms.DialogResult.OK Then

            If _Converter.GetNewLicence(Fileselect.FileName) Then

                'Bekannt geben, dass alles ok ist und 
                LabelCustomerNoInfo.Text = _Converter.Licence.CustomerNo.ToString
                LabelCustomerNameInfo.Text = _Converter.Licence.CustomerName

                'Bekanntgeben, dass alles geklappt hat
                _Converter.Messenger.Message(677).Show()

            End If
        End If


        Fileselect.Dispose()

    End Sub

    Private Sub ToolStripButtonGetLicenceBridgingCode_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButtonGetLicenceBridgingCode.Click
        Dim LicenceBridgingCode As String = ""


        LicenceBridgingCode = InputBox("Überbrückungscode eingeben", "Temporäre Lizenzüberbrückung")

        ' InputBox also returns an empty string on Cancel, so either way the converter is left
        ' untouched.
        If LicenceBridgingCode = "" Then

            Exit Sub

        End If

        Try

            ' The setter decrypts the code, checks that the customer number matches the licence
            ' and that the time lies in the future, and only then sets
            ' ByPassLicencingUntilDateTime. For example, a limit of 31.12.2030 18:00 is shown as
            ' "31.12.2030, 18:00 Uhr.".
            _Converter.LicenceBridgingCode = LicenceBridgingCode

            Dim IgnoreString As String = String.Concat(Format(_Converter.ByPassLicencingUntilDateTime, "dd.MM.yyyy"), ", ", Format(_Converter.ByPassLicencingUntilDateTime, "HH:mm"), " Uhr.")

            _Converter.Messenger.Message(683).Show(_Converter.Licence.CustomerNo.ToString, IgnoreString)

        Catch ex As Exception

            Dim Cancel As Boolean = False

            If TypeOf ex Is clsSELVEVELBase.LicenceBridgingCodeIsInvalidException Then
                Cancel = True
                _Converter.Messenger.Message(678).Show()
            End If

            If TypeOf ex Is clsSELVEVELBase.LicenceBridgingCodeTimeExceededException Then
                Cancel = True
                _Converter.Messenger.Message(679).Show()
            End If

            ' Any other exception, for example one raised while decrypting, is shown with its own
            ' text in message 680.
            If Not Cancel Then
                _Converter.Messenger.Message(680).Show(ex.Message)
            End If

        End Try

    End Sub


#End Region

End Class
