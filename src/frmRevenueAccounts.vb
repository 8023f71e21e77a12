' An embedded form that edits revenue accounts in a grid bound to the logic object's view. The
' first time the form is shown, and each time it becomes visible again, it binds the grid and runs
' an edit-level validation on the logic object. Only after that does it switch on per-cell
' validation through a shared flag. Cell edits are then checked by the logic object, which can
' cancel them. Toolbar buttons jump to the new row or remove the current row.
Imports ixnoviaUniversal

Friend Class frmRevenueAccounts

    Friend Sub New(ByVal RevenueAccounts As clsRevenueAccounts)
        InitializeComponent()
        ' Turning off TopLevel, filling the parent and dropping the border let this form be hosted
        ' inside another container like a child control.
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _RevenueAccounts = RevenueAccounts
    End Sub

    Private _RevenueAccounts As clsRevenueAccounts = Nothing

#Region "Bindings"
    Private Sub SetDatabindings()
        ' When there is no view or the view is empty, the logic object's view is taken and the
        ' grid is rebuilt. A non-empty view keeps the existing columns.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _RevenueAccounts.RevenueAccountsView
            _GridInitialized = False
        End If
        If Not _GridInitialized Then
            With DataGridView1
                ' Clearing the source first lets the columns be regenerated from the view. The
                ' column names used below must exist in it, or the lookups return Nothing.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _RevenueAccounts.RevenueAccountsView
                DataGridview1.Columns("ID").Visible = False
                With DataGridview1.Columns("RevAccountNo")
                    .HeaderText = "Erlös-" & vbCrLf & "Konto"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                DataGridview1.Columns("RevAccountNo").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                DataGridview1.Columns("Description").HeaderText = "Beschreibung"
                DataGridview1.Columns("Description").Width = 644
            End With
            _GridInitialized = True
        End If
    End Sub

    Private _CurrentDataView As DataView = Nothing

#End Region

#Region "Private variables"
    ''' <summary>
    ''' This flag gates CellValidating. It is false while the form is hidden and while the bindings
    ''' and the edit-level validation run.
    ''' </summary>
    Private _DoValidateEvents As Boolean = False
    Private _GridInitialized As Boolean = False
    Private _HasShown As Boolean = False
#End Region

#Region "Properties"

    Friend ReadOnly Property LogicObject As clsRevenueAccounts
        Get
            Return _RevenueAccounts
        End Get
    End Property
#End Region

#Region "Buttons"

    Private Sub ToolStripButtonDelete_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDelete.Click
        'CausesValidation reset to True at the end!
        DataGridVIew1.CausesValidation = False
        Dim row As Integer = -1
        Try
            ' A missing current row throws here, and the empty Catch then skips the removal.
            row = DataGridVIew1.CurrentRow.Index
            DataGridVIew1.CancelEdit()
            DataGridVIew1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            ' The index is compared again after the cancel and commit, because committing can move
            ' the current row. A row is removed only if it is still the row that was current
            ' before.
            If DataGridVIew1.CurrentRow.Index = row Then
                DataGridVIew1.Rows.Remove(DataGridVIew1.CurrentRow)
            End If
        Catch ex As Exception
        End Try
        DataGridVIew1.CausesValidation = True
    End Sub

    Private Sub ToolStripButtonInsert_Click(sender As Object, e As EventArgs) Handles ToolStripButtonInsert.Click
        Try
            ' This scrolls to the new-row placeholder and starts editing in its first displayed
            ' column. Any failure, for example when there is no new row, is ignored.
            DataGridVIew1.FirstDisplayedScrollingRowIndex = DataGridVIew1.NewRowIndex
            Dim cell As DataGridViewCell = DataGridVIew1.Rows(DataGridVIew1.NewRowIndex).Cells(DataGridVIew1.FirstDisplayedScrollingColumnIndex)
            DataGridVIew1.CurrentCell = cell
            cell.Selected = True
            DataGridVIew1.BeginEdit(False)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Form events"
    Private Sub frmBankAccounts_Shown_Or_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim doValidate As Boolean = False
        ' The first Shown or VisibleChanged event always validates. Later events validate only
        ' when the form becomes visible.
        If Not _HasShown Then
            _HasShown = True
            doValidate = True
        Else
            doValidate = Me.Visible
        End If
        If doValidate Then
            _DoValidateEvents = False
            SetDatabindings()
            _RevenueAccounts.Validate(clsSELVEVELBase.ValdiationLevels.Edit)
            _DoValidateEvents = True
        Else
            _DoValidateEvents = False
        End If
    End Sub

    Private Sub DataGridview1_MouseWheel(sender As Object, e As MouseEventArgs) Handles DataGridview1.MouseWheel
        ' Turning the mouse wheel discards the cell value that is being edited.
        DataGridVIew1.CancelEdit()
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
            ' Invalid indices leave currentCell as Nothing, so validation is skipped.
            currentCell = DataGridVIew1.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Catch ex As Exception
        End Try
        If currentCell Is Nothing Then
            doValidate = False
        End If
        If doValidate Then
            ' Hidden columns such as ID and read-only cells are never checked.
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
            ' The extra parentheses pass the cell reference by value. Any MessageID other than -1
            ' cancels the edit and keeps focus in the cell.
            If _RevenueAccounts.Validate((currentCell), True).MessageID <> -1 Then e.Cancel = True
        End If
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Cancelling here stops the grid from raising its default data error dialog.
        e.Cancel = True
    End Sub

#End Region
End Class
