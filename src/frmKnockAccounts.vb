Friend Class frmKnockAccounts

    Private _KnockAccounts As clsKnockAccounts = Nothing
    Private _CurrentDataView As DataView = Nothing
    Private _HasShown As Boolean = False
    Private _GridInitialized As Boolean = False
    ''' <summary>
    ''' This stays False until the first binding, so edits are not validated before then.
    ''' </summary>
    Private _DoValidateEvents As Boolean = False

    ''' <summary>
    ''' initializes this class
    ''' </summary>
    ''' <param name="KnockAccounts">the logic object to be displayed here</param>
    Friend Sub New(KnockAccounts As clsKnockAccounts)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        _KnockAccounts = KnockAccounts

    End Sub

    ''' <summary>
    ''' Sets the data bindings to knockaccounts object.
    ''' Intializes the grid.
    ''' </summary>
    Private Sub SetDataBindings()

        '//we always need an updated copy.
        'Undo antipattern#4
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            ' The view is rebound only when it is missing or empty, and that forces the grid to be
            ' rebuilt.
            _CurrentDataView = _KnockAccounts.KnockAccountsView
            _GridInitialized = False
        End If

        If Not _GridInitialized Then

            'configure grid:
            With DataGridview1
                'Clear the grid before setting any options!
                .DataSource = Nothing
                ' Columns are cleared so that the columns generated from the new source do not add
                ' to old ones.
                .Rows.Clear()
                .Columns.Clear()

                .DataSource = _KnockAccounts.KnockAccountsView

                'Hide other columns
                .Columns("ID").Visible = False

                'Configure column header, caption, size, etc
                With .Columns("KnockAccountNo")
                    ' The header has three lines, and it only shows in full because the header
                    ' height is auto-sized.
                    .HeaderText = "Ausgeschlossenes" & vbNewLine &
                        "Debitoren-" & vbNewLine &
                        "Konto"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .MinimumWidth = 120
                End With

                With .Columns("Description")
                    .HeaderText = "Beschreibung"
                    .Width = 644
                End With

            End With

        End If

    End Sub

    Friend ReadOnly Property LogicObject As clsKnockAccounts
        Get
            Return _KnockAccounts
        End Get
    End Property

    ''' <summary>
    ''' delete the current row
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ToolStripButtonDelete_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDelete.Click

        'this seems to be an antipattern#14
        'http://www.pinvoke.net/default.aspx/Enums.DataGridViewDataErrorContexts
        'https://www.codeproject.com/Tips/502214/There-are-multiple-legal-ways-to-capture-errors-in
        ' ... Applets like this may be forced to choose the easiest way,
        ' since they have no control over the ultimate end-user experience 
        ' or the overall design strategy the app is employing.

        DataGridview1.CausesValidation = False ' antipattern#8

        Dim OldIndex As Integer = -1

        Try
            ' CurrentRow is Nothing on an empty grid, and the resulting exception is caught, so
            ' nothing is removed.
            OldIndex = DataGridview1.CurrentRow.Index
            ' Cancelling and committing the pending edit can drop an uncommitted new row and move
            ' the current row, so the index is compared again before removing.
            DataGridview1.CancelEdit()
            DataGridview1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            If DataGridview1.CurrentRow.Index = OldIndex Then

                '-- the default case, most of the times..

                DataGridview1.Rows.Remove(DataGridview1.CurrentRow)

            End If

        Catch ex As Exception
            '-- Swallow it..
            'antipattern#7

        End Try

        ' This runs after the Try block, so validation is switched back on even when the removal
        ' failed.
        DataGridview1.CausesValidation = True 'antipattern#8

    End Sub


    ''' <summary>
    ''' insert a row and go to edit mode
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ToolStripButtonInsert_Click(sender As Object, e As EventArgs) Handles ToolStripButtonInsert.Click

        Try
            ' This throws when the grid has no new row (NewRowIndex is -1), and the Catch turns
            ' the click into a no-op.
            DataGridview1.FirstDisplayedScrollingRowIndex = DataGridview1.NewRowIndex
            ' This uses the first displayed column rather than column 0, because the ID column is
            ' hidden.
            Dim Cell As DataGridViewCell = DataGridview1.Rows(DataGridview1.NewRowIndex).Cells(DataGridview1.FirstDisplayedScrollingColumnIndex)
            DataGridview1.CurrentCell = Cell
            Cell.Selected = True
            DataGridview1.BeginEdit(False)
        Catch ex As Exception
            'antipattern#7
        End Try

    End Sub


    Private Sub frmKnockAccounts_Shown_Or_VisibleChanged(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged

        Dim DoSetDataBindings As Boolean = False

        If Not _HasShown Then
            _HasShown = True
            DoSetDataBindings = True
        Else
            DoSetDataBindings = Me.Visible
        End If
        If DoSetDataBindings Then
            ' Cell validation stays off while the grid is rebound and the object is validated, so
            ' rebinding cannot cancel cell changes.
            _DoValidateEvents = False
            SetDataBindings()
            _KnockAccounts.Validate(clsSELVEVELBase.ValdiationLevels.Edit) 'Edit... it is smarter this way.
            _DoValidateEvents = True
        Else
            ' When the panel is hidden, its cells are not validated.
            _DoValidateEvents = False
        End If

    End Sub


    Private Sub DataGridview1_MouseWheel(sender As Object, e As MouseEventArgs) Handles DataGridview1.MouseWheel
        ' Scrolling with the wheel discards an uncommitted cell value.
        DataGridview1.CancelEdit()
    End Sub

    ''' <summary>
    ''' empty currentRow has to be deleted by some keypress.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DataGridview1_RowHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridview1.RowHeaderMouseClick
        Try
            DataGridview1.AcceptChanges()
        Catch ex As Exception
            'Do nothing by system design.
            'System designs:
            'Pressing an empty row means to exit editing of this row.
            'If the row is empty we accept this (for new rows) and remove them.
        End Try

    End Sub

    Private Sub DataGridView1_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridview1.CellValidating

        e.Cancel = False
        Dim DoValidate As Boolean = True
        Dim curCell As DataGridViewCell = Nothing

        Try
            ' The row may already be gone, for example after a delete, and a failed lookup leaves
            ' curCell Nothing so validation is skipped.
            curCell = DataGridview1.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Catch ex As Exception
            'Do nothing by system design.
        End Try
        If curCell Is Nothing Then
            DoValidate = False
        End If

        ' Hidden cells like ID and read-only cells are never validated.
        If DoValidate AndAlso (Not curCell.OwningColumn.Visible Or curCell.ReadOnly) Then
            DoValidate = False
        End If
        If DoValidate AndAlso Not _DoValidateEvents Then
            DoValidate = False
        End If
        ' Any MessageID other than -1 counts as an error and keeps the focus in the cell.
        If DoValidate AndAlso _KnockAccounts.Validate(curCell, True).MessageID <> -1 Then
            e.Cancel = True
        End If

    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridview1.DataError

        'We handel the error "above" ...
        e.Cancel = True

    End Sub

End Class
