''' <summary>
''' Modal dialog that reports a session's data status when it is first shown. It hides the debtor
''' group and shrinks the form when the mandate settings turn off debtor export. It then asks the
''' session for a status result, fills four count labels and the description, shows one icon by
''' status, and adds the caller's message.
''' </summary>
Friend Class dlgDataStatus

    Private _Converter As clsSELVEVELBase = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _Message As String = ""

    ''' <summary>
    ''' LogicObject must not be Nothing, because its Parent is read here and its settings and status
    ''' are read on Shown.
    ''' </summary>
    Friend Sub New(LogicObject As clsSELVEVELSession, Message As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        _Session = LogicObject
        _Converter = _Session.Parent
        _Message = Message
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub


    Friend ReadOnly Property LogicObject As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    Private Sub dlgDataStatus_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown


        If Not _Session.MandateSettings.MandateSettingsRow.UseDebtorExport Then
            GroupBoxDebtors.Visible = False
            ' Subtracting the group's height keeps the form from showing an empty gap where the
            ' group was.
            Me.Height = Me.Height - GroupBoxDebtors.Height
        End If

        Dim Result As clsSELVEVELSession.GetDataStatusResult = _Session.GetDataStatus

        LabelSellableOPs.Text = Result.SellableOPs.ToString
        LabelLabelNotSellableOpsWithFailure.Text = Result.NotSellableOPsWithFailure.ToString
        LabelDebtorsToRework.Text = Result.SELVEVELDebtorsToRework.ToString
        LabelNotSellableDebtorsWithFailure.Text = Result.NotSellabledDebtorsWithFailure.ToString

        Select Case Result.Status
            Case clsSELVEVELSession.DataStatus.OK
                Me.PictureBoxOK.Visible = True
            ' Warning shows the warning icon, ErrorsNotTransferable the error icon. Any other
            ' status leaves all three icons hidden.
            Case clsSELVEVELSession.DataStatus.Warning
                Me.PictureBoxWarning.Visible = True
            Case clsSELVEVELSession.DataStatus.ErrorsNotTransferable
                Me.PictureBoxError.Visible = True
            Case Else
                ' Tu nichts
        End Select

        LabelStatusDescription.Text = Result.StatusDescription
        LabelMessage.Text = _Message

    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' The OK button returns Cancel, so a caller that checks for DialogResult.OK never sees it
        ' from this button.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
