Imports ixnoviaUniversal

''' <summary>
''' Page of the SELVEVEL obligos of the current mandate. An obligo is deleted together with its
''' debtors and included accounts.
''' </summary>
Friend Class frmSELVEVELObligos

    Friend Sub New(ByVal SELVEVELObligos As clsSELVEVELObligos)
        InitializeComponent()
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _SELVEVELObligos = SELVEVELObligos
        _Messenger = _SELVEVELObligos.Parent.Parent.Parent.Messenger
    End Sub

    Private _SELVEVELObligos As clsSELVEVELObligos = Nothing
    Private _Messenger As Messenger = Nothing

#Region "Bindings"
    Private Sub SetDatabindings()
        ' A missing or empty view forces a rebind and a full rebuild of the columns.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _SELVEVELObligos.SELVEVELObligosView
            _GridInitialized = False
        End If
        If Not _GridInitialized Then
            With DataGridview1
                ' The data source must be detached first, because a data-bound grid refuses to
                ' clear its rows programmatically.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .ShowRowErrors = True
                With .Columns("SELVEVELObligoNr")
                    .HeaderText = "Obligo-" & vbCrLf & "Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With .Columns("CurrencyCode")
                    .HeaderText = "Währung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                .Columns("SELVEVELCompanyName").HeaderText = "Firma"
                .Columns("SELVEVELCompanyName").Width = 250
                With .Columns("OpExportBalancesTransitAccount")
                    .HeaderText = "Verrechnungskonto" & vbCrLf & "OP-Ausgleich"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    ' The transit account is checked and used only by the OP balance of the
                    ' comfort factoring (type 1).
                    .Visible = (_SELVEVELObligos.Parent.Parent.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1)
                End With
                With .Columns("OPFrom")
                    .HeaderText = "OPs vom"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With .Columns("OPTo")
                    .HeaderText = "OPs bis"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
            End With
            _GridInitialized = True
        End If
    End Sub

    Private _CurrentDataView As DataView = Nothing

#End Region

#Region "Private variables"
    Private _DoValidateEvents As Boolean = False
    Private _CurrentRowChanged As Boolean = False
    Private _GridInitialized As Boolean = False
    Private _HasShown As Boolean = False
#End Region

#Region "Properties"

    Friend ReadOnly Property LogicObject As clsSELVEVELObligos
        Get
            Return _SELVEVELObligos
        End Get
    End Property
#End Region

#Region "Buttons"

    Private Sub ToolStripButtonDelete_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDelete.Click
        'CausesValidation reset to True at the end!
        DataGridview1.CausesValidation = False
        Dim ObligoNo As Integer = 0
        ' A missing current row throws here and is swallowed, so validation is still switched back
        ' on below.
        Try
            DataGridview1.CancelEdit()
            ' Cancelling the edit discards an uncommitted new row, which leaves nothing to delete.
            If Not DataGridview1.CurrentRow.IsNewRow AndAlso Int32.TryParse(DataGridview1.CurrentRow.Cells("SELVEVELObligoNr").Value.ToString, ObligoNo) Then
                DeleteObligo(ObligoNo)
            End If
        Catch ex As Exception
        End Try
        DataGridview1.CausesValidation = True
    End Sub

    ''' <summary>
    ''' Deletes an obligo after asking: all OPs and obligo sums, the obligo's debtors and included
    ''' accounts, and the obligo row itself. Returns False when the user declines.
    ''' </summary>
    Friend Function DeleteObligo(ByVal ObligoNo As Integer) As Boolean
        If _Messenger.Message(854).Show(ObligoNo.ToString) <> MsgBoxResult.Yes Then
            Return False
        End If
        _SELVEVELObligos.DeleteObligo(ObligoNo)
        ' DeleteObligo leaves the obligo row in place; deleting it also removes it from the grid.
        Dim ObligoRow As dtsSELVEVELSession.tabSELVEVELObligosRow = _SELVEVELObligos.Parent.Parent.DataSet.tabSELVEVELObligos.FindBySELVEVELObligoNr(ObligoNo)
        If ObligoRow IsNot Nothing Then
            ObligoRow.Delete()
            ' Removed for good: the balance export reads every row of the table.
            ObligoRow.AcceptChanges()
        End If
        Return True
    End Function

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
#End Region

#Region "Form events"
    Private Sub frmSELVEVELObligos_Shown_Or_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim doValidate As Boolean = False
        ' The first event always rebinds; later ones rebind only when becoming visible, and hiding
        ' turns validation off.
        If Not _HasShown Then
            _HasShown = True
            doValidate = True
        Else
            doValidate = Me.Visible
        End If
        If doValidate Then
            ' Validation events stay off while rebinding, so cells are not checked against
            ' half-built columns.
            _DoValidateEvents = False
            SetDatabindings()
            _SELVEVELObligos.Validate(clsSELVEVELBase.ValdiationLevels.Edit)
            _DoValidateEvents = True
        Else
            _DoValidateEvents = False
        End If
    End Sub

    Private Sub DataGridview1_MouseWheel(sender As Object, e As MouseEventArgs) Handles DataGridview1.MouseWheel
        ' Scrolling with the wheel discards any uncommitted cell edit.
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
            currentCell = DataGridview1.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Catch ex As Exception
        End Try
        If currentCell Is Nothing Then
            doValidate = False
        End If
        If doValidate Then
            ' Hidden or read-only cells, such as ID, are never checked.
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
            ' An edited cell marks its row, so the row check runs when the row is left.
            If DataGridview1.IsCurrentCellDirty Then _CurrentRowChanged = True
            ' The parentheses pass the cell by value. A failed rule keeps focus in the cell.
            If _SELVEVELObligos.Validate((currentCell), True).MessageID <> -1 Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' An edited row is checked as a whole when it is left, so cells the user never entered are
    ''' checked too. The row is not held; its first faulty cell is selected instead.
    ''' </summary>
    Private Sub DataGridView1_RowValidating(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridview1.RowValidating
        e.Cancel = False
        Dim currentRow As DataGridViewRow = Nothing
        If _DoValidateEvents AndAlso _CurrentRowChanged Then
            Try
                currentRow = DataGridview1.Rows(e.RowIndex)
            Catch ex As Exception
            End Try
        End If
        _CurrentRowChanged = False
        If currentRow IsNot Nothing Then
            ' Validation stays off while the selection is moved to the faulty cell.
            _DoValidateEvents = False
            Dim result As clsSELVEVELBase.ValidateResult = _SELVEVELObligos.Validate(currentRow, True)
            If result.MessageID <> -1 And result.InvalidFieldName <> "" Then
                DataGridview1.ClearSelection()
                currentRow.Cells(result.InvalidFieldName).Selected = True
            End If
            _DoValidateEvents = True
        End If
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridview1.DataError
        ' Handling this event suppresses the grid's default error dialog.
        e.Cancel = True
    End Sub

#End Region
End Class
