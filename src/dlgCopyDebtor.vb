''' <summary>
''' Lets the user pick a destination obligo for copying a debtor, excluding the debtor's current
''' obligo. The constructor looks up the source debtor in the session dataset, shows its account
''' number and names, then fills the combo box. Two parallel lists hold the obligo numbers and their
''' display strings at matching indexes. On OK, the selected index is mapped back to a number, which
''' the caller reads through DestObligoNr.
''' </summary>
Friend Class dlgCopyDebtor
    Inherits System.Windows.Forms.Form
    Private _Converter As clsSELVEVELBase = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _Obligos As List(Of Integer)
    Private _ObligoInfos As List(Of String)
    Private _SourceDebtorID As Integer
    Private _SourceObligo As Integer
    Private _DestObligoNo As Integer = 0

    Friend Sub New(Session As clsSELVEVELSession, SourceDebtorID As Integer, SourceObligo As Integer)
        InitializeComponent()
        _Session = Session
        _Converter = _Session.Parent
        _SourceDebtorID = SourceDebtorID
        _SourceObligo = SourceObligo

        ' The filter must match exactly one row; if no debtor or more than one matches, the
        ' constructor throws before the form is shown.
        Using view As New DataView(_Session.DataSet.tabSELVEVELDebtors, "ID=" + SourceDebtorID.ToString(), "", DataViewRowState.CurrentRows)

            If view.Count <> 1 Then
                Throw New System.ApplicationException("Debitor nicht vorhanden")
            End If

            Dim row As dtsSELVEVELSession.tabSELVEVELDebtorsRow = view.Item(0).Row
            LabelDebtorName.Text = row.KtoNr.ToString() + ", " + row.Name + " " + row.Name2
        End Using

        _Obligos = New List(Of Integer)
        _ObligoInfos = New List(Of String)
        SetComboDataSource()
    End Sub

    Private Sub SetComboDataSource()
        ' This skips the source obligo and sorts by number; with obligos 1, 2 and 3 and source 2,
        ' the combo lists 1 then 3.
        Using view As New DataView(_Session.DataSet.tabSELVEVELObligos, "SELVEVELObligoNr<>" + _SourceObligo.ToString(), "SELVEVELObligoNr", DataViewRowState.CurrentRows)

            For Each rowView As DataRowView In view
                Dim row As dtsSELVEVELSession.tabSELVEVELObligosRow = rowView.Row
                _Obligos.Add(row.SELVEVELObligoNr)
                _ObligoInfos.Add(row.SELVEVELObligoNr.ToString() + " (" + row.CurrencyCode + ",  " + row.SELVEVELCompanyName + ")")
            Next
        End Using

        ' The display strings are bound directly, so SelectedIndex points at the same position in
        ' _Obligos.
        ComboBoxObligos.DataSource = _ObligoInfos
    End Sub

    Friend ReadOnly Property DestObligoNr() As Integer
        Get
            Return _DestObligoNo
        End Get
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim result As Boolean = True

        ' When no obligo is selected, for example when the list is empty, a message is shown and
        ' the dialog stays open.
        If ComboBoxObligos.SelectedValue Is Nothing Then
            _Converter.Messenger.Message(655).Show()
            result = False
        End If

        If result Then
            ' DestObligoNr stays 0 unless this line runs.
            _DestObligoNo = _Obligos(ComboBoxObligos.SelectedIndex)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

End Class
