' Collects a bank statement number, a statement date and an optional cheque number in a modal
' dialog, and hands them to the caller through read-only properties. When the dialog is shown, the
' date box is filled in. OK checks the fields in order and closes only when all of them pass.
' Cancel sets the values back to zero. Read the properties only after the dialog returns OK,
' because a failed check or a cancel leaves zero and the default date.
Imports ixnoviaUniversal

''' <summary>
''' Dialog für Formulardaten des Meldungsfax
''' </summary>
Friend Class dlgMeldungsfaxKoopFactoring

    Private _SELVEVELOps As clsDFBOPs = Nothing
    Private _Messenger As Messenger


    ''' <summary>
    ''' Needs SELVEVELOps and its Parent chain three levels up to be set; the messenger is taken
    ''' from there once and is used for every validation message.
    ''' </summary>
    Friend Sub New(ByVal SELVEVELOps As clsDFBOPs)

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me._SELVEVELOps = SELVEVELOps
        Me._Messenger = Me._SELVEVELOps.Parent.Parent.Parent.Messenger
    End Sub

    ''' <summary>
    ''' Fills in the previous working day: Tuesday to Saturday give yesterday, and on Sunday a
    ''' second step back turns Saturday into Friday.
    ''' </summary>
    Private Sub dlgMeldungsfax_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim WorkDate As Date = Now.AddDays(-1)
        If Now.DayOfWeek = DayOfWeek.Sunday Then
            WorkDate = WorkDate.AddDays(-1)
        End If
        ' On a Monday it goes back two more days, so Monday gives Friday too.
        If Now.DayOfWeek = DayOfWeek.Monday Then
            WorkDate = WorkDate.AddDays(-2)
        End If
        Me.TextBoxKontoauszugDatum.Text = Format(WorkDate, "dd.MM.yyyy")

    End Sub


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim ok As Boolean = False
        Dim WorkDate As Date

        'Nr Kontoauszug
        If Me.TextBoxKontoauszugNr.Text.Length > 0 Then
            ' TryParse writes into the field even when it fails, and zero or negative numbers are
            ' rejected, so an entry of "0" shows message 667.
            If Integer.TryParse(Me.TextBoxKontoauszugNr.Text, Me._KtoAzgNr) AndAlso Me._KtoAzgNr > 0 Then
                ok = True
            End If
        End If
        ' Each check runs only when the one before it passed, so only the first failure shows a
        ' message.
        If ok = False Then
            Me._Messenger.Message(667).Show()
        End If

        'Datum Kontoauzug
        If ok = True Then
            ok = False
            If Me.TextBoxKontoauszugDatum.Text.Length > 0 Then
                If Date.TryParse(Me.TextBoxKontoauszugDatum.Text, Me._KtoAzgDate) Then
                    ok = True
                End If
            End If
            If ok = False Then
                Me._Messenger.Message(668).Show()
            End If
        End If

        'Nr eingereichte Schecks, falls angegeben
        If ok = True AndAlso Me.TextBoxScheckNr.Text.Length > 0 Then
            ok = False
            If Integer.TryParse(Me.TextBoxScheckNr.Text, Me._ScheckNr) AndAlso Me._ScheckNr > 0 Then
                ok = True
            End If
            If ok = False Then
                Me._Messenger.Message(669).Show()
            End If
        End If

        'Werte rücksetzen, falls Eingaben ungültig
        If ok = False Then
            Me._KtoAzgNr = 0
            ' WorkDate is never assigned in this method, so the date falls back to the default
            ' Date value, the same result Cancel gets by assigning Nothing.
            Me._KtoAzgDate = WorkDate
            Me._ScheckNr = 0
        End If


        If ok = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click


    Me._KtoAzgNr = 0
    Me._KtoAzgDate = Nothing
    Me._ScheckNr = 0
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()

  End Sub

    Private _KtoAzgNr As Integer = 0
    Friend ReadOnly Property KtoAzgNr() As Integer
        Get
            Return Me._KtoAzgNr
        End Get

    End Property
    Private _KtoAzgDate As Date
    Friend ReadOnly Property KtoAzgDate() As Date
        Get
            Return Me._KtoAzgDate
        End Get

    End Property
    Private _ScheckNr As Integer = 0
    ''' <summary>
    ''' Returns the number as text, so a cheque number that was left out or reset comes back as "0",
    ''' not as an empty string.
    ''' </summary>
    Friend ReadOnly Property ScheckNr() As String
        Get
            Return Me._ScheckNr.ToString
        End Get

    End Property

End Class
