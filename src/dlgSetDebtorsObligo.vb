''' <summary>
'''   Anzeige einer Liste aller Obligos.
'''   Nach Auswahl kann Zielobligo ins ZfD geschrieben werden.
''' </summary>
Friend Class dlgSetDebtorsObligo

  '===============================================================================================================================================
  'Ctor. 
  Friend Sub New(ByVal Session As clsSELVEVELSession)
    Me.InitializeComponent()

    _Session = Session
    ' The session's Parent supplies the messenger that OK_Button_Click uses.
    _Converter = _Session.Parent

    ' Both lists must exist before SetComboDataSource runs, because it appends to them.
    _Obligos = New List(Of Integer)
    _ObligoInfos = New List(Of String)

    Me.SetComboDataSource()
  End Sub
  '===============================================================================================================================================
  Private _Converter As clsSELVEVELBase = Nothing
  Private _Session As clsSELVEVELSession = Nothing


  '===============================================================================================================================================
  'Setzt Datenbindung der ComboBox.
  Private Sub SetComboDataSource()
    ' Rows come sorted by SELVEVELObligoNr and include only current rows. The empty filter keeps
    ' every row. Both lists are filled in this same order, so an index in one matches the other.
    Using View As New DataView(_Session.DataSet.tabSELVEVELObligos, "", "SELVEVELObligoNr", DataViewRowState.CurrentRows)
      For Each entry As DataRowView In View
        Dim row As dtsSELVEVELSession.tabSELVEVELObligosRow = CType(entry.Row, dtsSELVEVELSession.tabSELVEVELObligosRow)
        Me._Obligos.Add(row.SELVEVELObligoNr)
        Me._ObligoInfos.Add(row.SELVEVELObligoNr.ToString + " (" + row.CurrencyCode + ",  " + row.SELVEVELCompanyName + ")")
      Next
    End Using
    ' Binding a List(Of String) makes each text its own SelectedValue, so the combo shows only the
    ' info texts and the numbers are kept only in _Obligos.
    Me.ComboBoxObligos.DataSource = Me._ObligoInfos
  End Sub
  Private _Obligos As List(Of Integer)
  Private _ObligoInfos As List(Of String)
  '===============================================================================================================================================
  'Zielobligo, das per OK-Button zum Aufrufer zurückgeliefert wird.
  Private _DestObligoNo As Integer = 0
  ''' <summary>
  ''' Stays 0 unless OK succeeds, so a caller that cancels or closes the dialog some other way reads
  ''' 0.
  ''' </summary>
  Friend ReadOnly Property DestObligoNr() As Integer
    Get
      Return _DestObligoNo
    End Get
  End Property
  '===============================================================================================================================================
  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Dim ok As Boolean = True

    '---------------------------------------------------------------------------------------------------------------------------------------------
    'Auswahl eines Obligos.
    If Me.ComboBoxObligos.SelectedValue Is Nothing Then
      Me._Converter.Messenger.Message(655).Show()
      ok = False
    End If


    If ok = True Then
      ' SelectedIndex works as an index into _Obligos because both lists share one order; for
      ' example, with Obligos 3 and 7 loaded, choosing the second text gives index 1 and returns
      ' 7.
      Me._DestObligoNo = Me._Obligos.Item(Me.ComboBoxObligos.SelectedIndex)
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
    End If
  End Sub
  '===============================================================================================================================================
  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    ' Leaves _DestObligoNo unchanged, so a cancel before any successful OK returns 0 to the
    ' caller.
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub
  '===============================================================================================================================================
End Class
