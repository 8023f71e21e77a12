' Asks for the presentation list number of a report fax for Komfort-Factoring. When the dialog is
' shown, it displays the last exported list number and date from the mandate settings and proposes
' the number from GetNewPresentationListNo. OK accepts only a valid number and stores it in
' NewPresentationListNo. The caller reads that value after DialogResult OK, and Cancel leaves it
' at 0.
Imports dekodiUniversal.Validators

Friend Class dlgMeldungsfaxKomfortFactoring
#Region "Properties"

    Private _DFBOPs As clsDFBOPs = Nothing
    Private _NewPresentationListNo As Integer = 0

#End Region

    Private _PresentationListNoValidator As IntegerValidator = Nothing

#Region "Forms"

    Friend Sub New(ByVal SELVEVELOps As clsDFBOPs)

        InitializeComponent()

        _DFBOPs = SELVEVELOps

        ' Accepts only a whole number from 1 to 999, neither zero nor empty. On failure,
        ' OK_Button_Click shows GeneralMessage 785.
        _PresentationListNoValidator = New IntegerValidator("NewPresentationListNo")
        With _PresentationListNoValidator
            .BasicType = GetType(Int32)
            .LowerBound = 1
            .UpperBound = 999
            .ZeroAllowed = False
            .EmptyAllowed = False
            .GeneralMessage = 785

        End With

        'Zentrieren des Forms
        Me.CenterToScreen()
    End Sub

    Private Sub dlgMeldungsfaxKomfortFactroing_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Dim LastExPort As String = "---"

        Dim OPPresentationListNo As Integer = _DFBOPs.Parent.Parent.MandateSettings.MandateSettingsRow.LastExportOPPresentationListNo
        Dim PresentationListDate As DateTime = _DFBOPs.Parent.Parent.MandateSettings.MandateSettingsRow.LastExportOPDate

        ' A list number of 0 or the date 01.01.1900 means that nothing has been exported yet, so
        ' "---" stays.
        If (OPPresentationListNo <> 0) And (PresentationListDate <> Convert.ToDateTime("01.01.1900")) Then
            LastExPort = OPPresentationListNo.ToString & " / " & Format(PresentationListDate, "dd.MM.yyyy")
        End If

        txtLastExportOPPresentationListInfo.Text = LastExPort
        txtNewExportOPPresentationListNo.Text = _DFBOPs.GetNewPresentationListNo.ToString

    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        'Validieren der Eingabe
        If Not _PresentationListNoValidator.Validate(txtNewExportOPPresentationListNo.Text) Then
            ' The dialog stays open with DialogResult unchanged, so the user can correct the
            ' entry.
            _DFBOPs.Parent.Parent.Parent.Messenger.Message(CType(_PresentationListNoValidator.GeneralMessage, Integer)).Show()
            Exit Sub
        Else
            ' This line is reached only after the validator has accepted the text.
            _NewPresentationListNo = CType(txtNewExportOPPresentationListNo.Text, Integer)
            Me.DialogResult = DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' The value is reset so that a caller reading NewPresentationListNo after a cancel gets 0.
        _NewPresentationListNo = 0
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

#Region "gettersandsetter"
    Friend ReadOnly Property NewPresentationListNo As Integer
        Get
            Return _NewPresentationListNo
        End Get
    End Property
#End Region

End Class
