' Shows the included accounts of a clsIncludedAccounts object, with their obligo numbers, in an
' editable grid embedded as a borderless page, and can replace them from a CSV file. Showing the
' page, or making it visible again, binds the grid and checks all accounts at edit level while
' _DoValidateEvents blocks the cell handler. The import drops the held view so that
' SetDatabindings rebuilds the grid, then checks the rows again and restores the flag's previous
' state. Afterwards, a failed cell check holds the user in the edited cell.
Imports ixnoviaUniversal

''' <summary>
''' Page of the included accounts (eingeschlossene Konten) of the current mandate and their CSV
''' import.
''' </summary>
Friend Class frmIncludedAccounts

    ''' <summary>
    ''' The form is turned into a frameless child that fills its host. The messenger is taken from
    ''' the logic object's parent chain once, when the form is built.
    ''' </summary>
    Friend Sub New(ByVal IncludedAccounts As clsIncludedAccounts)
        InitializeComponent()
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _IncludedAccounts = IncludedAccounts
        _Messenger = _IncludedAccounts.Parent.Parent.Messenger
    End Sub

    Private _IncludedAccounts As clsIncludedAccounts = Nothing
    Private _Messenger As Messenger = Nothing

#Region "Bindings"
    Private Sub SetDatabindings()
        ' Rebuilding happens only when no view is held or the held view is empty, so setting the
        ' view to Nothing forces a full rebuild.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _IncludedAccounts.IncludedAccountsView
            _GridInitialized = False
        End If
        If Not _GridInitialized Then
            With DataGridview1
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .Columns("ID").Visible = False
                With .Columns("IncludedAccountNo")
                    .HeaderText = "Eingeschlossenes" & vbCrLf & "Konto"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    ' A minimum width keeps the account column readable when the grid sizes its
                    ' columns.
                    .MinimumWidth = 120
                End With
                With .Columns("SELVEVELObligoNr")
                    .HeaderText = "Obligo-" & vbCrLf & "Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                .Columns("Description").HeaderText = "Beschreibung"
                .Columns("Description").Width = 644
            End With
            _GridInitialized = True
        End If
    End Sub

    Private _CurrentDataView As DataView = Nothing

#End Region

#Region "Private variables"
    Private _DoValidateEvents As Boolean = False
    Private _GridInitialized As Boolean = False
    Private _HasShown As Boolean = False
#End Region

#Region "Properties"

    Friend ReadOnly Property LogicObject As clsIncludedAccounts
        Get
            Return _IncludedAccounts
        End Get
    End Property
#End Region

#Region "Buttons"

    Private Sub ToolStripButtonDelete_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDelete.Click
        'CausesValidation reset to True at the end!
        DataGridview1.CausesValidation = False
        Dim row As Integer = -1
        Try
            row = DataGridview1.CurrentRow.Index
            DataGridview1.CancelEdit()
            DataGridview1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            If DataGridview1.CurrentRow.Index = row Then
                DataGridview1.Rows.Remove(DataGridview1.CurrentRow)
            End If
        Catch ex As Exception
        End Try
        DataGridview1.CausesValidation = True
    End Sub

    Private Sub ToolStripButtonInsert_Click(sender As Object, e As EventArgs) Handles ToolStripButtonInsert.Click
        Try
            DataGridview1.FirstDisplayedScrollingRowIndex = DataGridview1.NewRowIndex
            Dim cell As DataGridViewCell = DataGridview1.Rows(DataGridview1.NewRowIndex).Cells(DataGridview1.FirstDisplayedScrollingColumnIndex)
            DataGridview1.CurrentCell = cell
            cell.Selected = True
            DataGridview1.BeginEdit(False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only a file confirmed with OK is imported. Cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub ToolStripButtonImportCSV_Click(sender As Object, e As EventArgs) Handles ToolStripButtonImportCSV.Click
        Using Dlg As New OpenFileDialog()
            Dlg.Filter = "CSV-Dateien (*.csv)|*.csv|Alle Dateien (*.*)|*.*"
            Dlg.Multiselect = False
            If Dlg.ShowDialog() = DialogResult.OK Then
                ImportIncludedAccountsCSV(Dlg.FileName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the included accounts by those of a CSV file (header KtoNr;ObligoNr;Beschreibung)
    ''' and shows the grid anew. Returns the number of accounts read, or -1 after a message.
    ''' </summary>
    Friend Function ImportIncludedAccountsCSV(ByVal FileName As String) As Integer
        ' The current flag is saved so that validation ends up as it was before, for example still
        ' off when the import runs while the page is hidden.
        Dim DoValidateEvents As Boolean = _DoValidateEvents
        _DoValidateEvents = False
        ' A pending cell edit is dropped before the table is replaced, so its value is not
        ' committed into the new data.
        DataGridview1.CancelEdit()
        Dim Count As Integer = _IncludedAccounts.ImportIncludedAccountsCSV(FileName)
        ' The import empties and refills the table even when it stops at a faulty line, so the
        ' grid is rebuilt and the rows are checked again in either case.
        _CurrentDataView = Nothing
        ' Because the held view was cleared just above, this always fetches the view anew and
        ' regenerates the columns.
        SetDatabindings()
        _IncludedAccounts.Validate(clsSELVEVELBase.ValdiationLevels.Edit)
        _DoValidateEvents = DoValidateEvents
        ' A count of 0 still gets message 855 with "0". A result of -1 shows nothing here, so for
        ' 12 accounts read, message 855 is shown with "12".
        If Count >= 0 Then
            _Messenger.Message(855).Show(Count.ToString)
        End If
        Return Count
    End Function
#End Region

#Region "Form events"
    Private Sub frmIncludedAccounts_Shown_Or_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim doValidate As Boolean = False
        ' Only the first event binds regardless of visibility. Later ones bind and check only when
        ' the page becomes visible.
        If Not _HasShown Then
            _HasShown = True
            doValidate = True
        Else
            doValidate = Me.Visible
        End If
        If doValidate Then
            _DoValidateEvents = False
            SetDatabindings()
            _IncludedAccounts.Validate(clsSELVEVELBase.ValdiationLevels.Edit)
            _DoValidateEvents = True
        Else
            _DoValidateEvents = False
        End If
    End Sub

    Private Sub DataGridview1_MouseWheel(sender As Object, e As MouseEventArgs) Handles DataGridview1.MouseWheel
        ' Turning the mouse wheel drops a pending cell edit rather than committing it.
        DataGridview1.CancelEdit()
    End Sub

    Private Sub DataGridview1_RowHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridview1.RowHeaderMouseClick
        Try
            DataGridview1.AcceptChanges()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DataGridView1_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridview1.CellValidating
        e.Cancel = False
        Dim doValidate As Boolean = True
        Dim currentCell As DataGridViewCell = Nothing
        Try
            ' When the row or cell cannot be reached, currentCell stays Nothing and the check is
            ' skipped.
            currentCell = DataGridview1.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Catch ex As Exception
        End Try
        If currentCell Is Nothing Then
            doValidate = False
        End If
        If doValidate Then
            If Not currentCell.OwningColumn.Visible Or currentCell.ReadOnly Then
                doValidate = False
            End If
        End If
        If doValidate Then
            If Not _DoValidateEvents Then
                doValidate = False
            End If
        End If
        If doValidate Then
            ' A MessageID other than -1 means the value failed, and Cancel keeps the focus in that
            ' cell.
            If _IncludedAccounts.Validate((currentCell), True).MessageID <> -1 Then e.Cancel = True
        End If
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridview1.DataError
        ' Handling DataError keeps the grid's default error dialog from appearing.
        e.Cancel = True
    End Sub

#End Region
End Class
