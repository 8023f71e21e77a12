' Replacement for the grid control of the maker's shared library dekodiUniversal: a DataGridView
' that opens combo boxes on one click and can commit the pending edit.
Imports System.Windows.Forms

Namespace dekodiUniversal

    ''' <summary>
    ''' A DataGridView with two additions: OpenCombosOnCellMouseClick and AcceptChanges.
    ''' </summary>
    Public Class DataGridview
        Inherits System.Windows.Forms.DataGridView

        ''' <summary>
        ''' When True, one click on a combo box cell starts editing it and drops its list down.
        ''' </summary>
        Public Property OpenCombosOnCellMouseClick As Boolean

        Protected Overrides Sub OnCellMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If Not OpenCombosOnCellMouseClick OrElse e.Button <> MouseButtons.Left OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim Cell As DataGridViewCell = Rows(e.RowIndex).Cells(e.ColumnIndex)
            If TypeOf Cell Is DataGridViewComboBoxCell AndAlso Not Cell.ReadOnly Then
                CurrentCell = Cell
                BeginEdit(True)
                Dim Combo As ComboBox = TryCast(EditingControl, ComboBox)
                If Combo IsNot Nothing Then Combo.DroppedDown = True
            End If
        End Sub

        Private _Moving As Boolean

        ''' <summary>
        ''' Moves the current cell around two faults of Mono's grid on a bound data view: a pending new
        ''' row loses itself (entering the new row of an editable list adds a row to the table at once
        ''' instead, but not while the grid's rows still hold a row removed from the list), and a
        ''' value that moves its row in a sorted view rebuilds the rows under the current cell (the
        ''' row is committed only after the current cell is let go).
        ''' </summary>
        Protected Overrides Function SetCurrentCellAddressCore(columnIndex As Integer, rowIndex As Integer, setAnchorCellAddress As Boolean, validateCurrentCell As Boolean, throughMouseClick As Boolean) As Boolean
            ' The moves of the list while a row is committed or added are ignored.
            If _Moving Then Return False
            Dim Manager As CurrencyManager = If(DataSource Is Nothing OrElse BindingContext Is Nothing, Nothing, CType(BindingContext(DataSource, DataMember), CurrencyManager))
            Dim View As System.Data.DataView = If(Manager Is Nothing, Nothing, TryCast(Manager.List, System.Data.DataView))
            _TargetRowIndex = rowIndex
            Dim AddRow As Boolean = View IsNot Nothing AndAlso Not Me.ReadOnly AndAlso rowIndex = NewRowIndex AndAlso rowIndex = View.Count
            Dim Item As System.ComponentModel.IEditableObject = If(CurrentCell Is Nothing, Nothing, TryCast(CurrentCell.OwningRow.DataBoundItem, System.ComponentModel.IEditableObject))
            If View Is Nothing OrElse Not AddRow AndAlso (Item Is Nothing OrElse Not IsCurrentCellInEditMode) Then Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
            Dim Target As System.Data.DataRow = If(AddRow OrElse rowIndex < 0, Nothing, TryCast(Rows(rowIndex).DataBoundItem, System.Data.DataRowView)?.Row)
            _Moving = True
            Try
                If Item IsNot Nothing Then Item.BeginEdit()
                If IsCurrentCellInEditMode AndAlso Not EndEdit() Then Return False
                If Not MyBase.SetCurrentCellAddressCore(-1, -1, True, False, False) Then Return False
                If Item IsNot Nothing Then Item.EndEdit()
                If AddRow Then
                    Target = View.Table.NewRow()
                    View.Table.Rows.Add(Target)
                End If
                Manager.Refresh()
                ' The current cell follows its row to the row's place in the sorted view.
                If Target IsNot Nothing Then rowIndex = Rows.Cast(Of DataGridViewRow)().First(Function(Row) TypeOf Row.DataBoundItem Is System.Data.DataRowView AndAlso CType(Row.DataBoundItem, System.Data.DataRowView).Row Is Target).Index
            Finally
                _Moving = False
            End Try
            Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        End Function

        ''' <summary>
        ''' Mono's grid adds a pending row to the list here whenever the current cell enters the new
        ''' row, also in a read-only grid and when the grid moves there itself after a row was removed.
        ''' The row a user adds is added in SetCurrentCellAddressCore instead.
        ''' </summary>
        Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
        End Sub

        ''' <summary>The row the current cell is being moved to.</summary>
        Private _TargetRowIndex As Integer

        ''' <summary>
        ''' Raises the row validation events, which Mono's grid never raises, when the current cell
        ''' leaves its row, after the cell's own validation.
        ''' </summary>
        Protected Overrides Sub OnRowLeave(e As DataGridViewCellEventArgs)
            MyBase.OnRowLeave(e)
            If e.RowIndex = _TargetRowIndex Then Exit Sub
            OnRowValidating(New DataGridViewCellCancelEventArgs(e.ColumnIndex, e.RowIndex))
            OnRowValidated(e)
        End Sub

        Private _CurrentCellDirty As Boolean

        ''' <summary>
        ''' Whether the current cell holds an edited value that is not committed yet. Mono's grid never
        ''' sets it, so it is kept here: typing into the editing control, a check box click and
        ''' NotifyCurrentCellDirty set it; committing the value, a new edit and the end of the edit
        ''' clear it.
        ''' </summary>
        Public Shadows ReadOnly Property IsCurrentCellDirty As Boolean
            Get
                Return _CurrentCellDirty AndAlso IsCurrentCellInEditMode
            End Get
        End Property

        Public Overrides Sub NotifyCurrentCellDirty(dirty As Boolean)
            MyBase.NotifyCurrentCellDirty(dirty)
            If dirty = IsCurrentCellDirty Then Exit Sub
            _CurrentCellDirty = dirty
            OnCurrentCellDirtyStateChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            _CurrentCellDirty = False
            MyBase.OnCellBeginEdit(e)
        End Sub

        Protected Overrides Sub OnEditingControlShowing(e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            RemoveHandler e.Control.TextChanged, AddressOf EditingControl_TextChanged
            AddHandler e.Control.TextChanged, AddressOf EditingControl_TextChanged
        End Sub

        Private Sub EditingControl_TextChanged(sender As Object, e As EventArgs)
            If IsCurrentCellInEditMode Then NotifyCurrentCellDirty(True)
        End Sub

        Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            Dim Cell As IDataGridViewEditingCell = TryCast(CurrentCell, IDataGridViewEditingCell)
            If Cell IsNot Nothing AndAlso Cell.EditingCellValueChanged Then NotifyCurrentCellDirty(True)
        End Sub

        ''' <summary>Mono's CommitEdit validates the cell and then stores its value.</summary>
        Protected Overrides Sub OnCellValidated(e As DataGridViewCellEventArgs)
            NotifyCurrentCellDirty(False)
            MyBase.OnCellValidated(e)
        End Sub

        Protected Overrides Sub OnColumnAdded(e As DataGridViewColumnEventArgs)
            If e.Column.CellTemplate IsNot Nothing AndAlso e.Column.CellTemplate.GetType() Is GetType(DataGridViewTextBoxCell) Then e.Column.CellTemplate = New BoundTextBoxCell()
            MyBase.OnColumnAdded(e)
        End Sub

        ''' <summary>
        ''' A text box cell whose value, when its bound column cannot store it, goes to the grid's
        ''' DataError event, as on Windows; Mono's grid throws it out of the cell's Value setter.
        ''' </summary>
        Private Class BoundTextBoxCell
            Inherits DataGridViewTextBoxCell

            Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean
                Try
                    Return MyBase.SetValue(rowIndex, value)
                Catch ex As Exception
                    DirectCast(DataGridView, DataGridview).OnDataError(True, New DataGridViewDataErrorEventArgs(ex, ColumnIndex, rowIndex, DataGridViewDataErrorContexts.Commit))
                    Return False
                End Try
            End Function
        End Class

        Protected Overrides Function CreateRowsInstance() As DataGridViewRowCollection
            Return New BoundRowCollection(Me)
        End Function

        ''' <summary>
        ''' Rows whose removal deletes the bound row of a data view, as on Windows; Mono's grid only
        ''' drops the grid row.
        ''' </summary>
        Private Class BoundRowCollection
            Inherits DataGridViewRowCollection

            Private ReadOnly _Grid As System.Windows.Forms.DataGridView

            Friend Sub New(Grid As System.Windows.Forms.DataGridView)
                MyBase.New(Grid)
                _Grid = Grid
            End Sub

            Public Overrides Sub Remove(dataGridViewRow As DataGridViewRow)
                Dim Item As System.Data.DataRowView = TryCast(dataGridViewRow.DataBoundItem, System.Data.DataRowView)
                If Item Is Nothing Then
                    MyBase.Remove(dataGridViewRow)
                Else
                    ' The current cell is let go first, so the grid does not move it into the new row.
                    _Grid.CurrentCell = Nothing
                    Item.Delete()
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Commits the pending cell and row edit to the bound data source. Throws when the data
        ''' source refuses the values.
        ''' </summary>
        Public Sub AcceptChanges()
            If IsCurrentCellInEditMode Then EndEdit()
            If DataSource IsNot Nothing AndAlso BindingContext IsNot Nothing Then
                BindingContext(DataSource, DataMember).EndCurrentEdit()
            End If
        End Sub

    End Class

End Namespace
