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

        ''' <summary>
        ''' Entering the new row of a bound list adds the row to the list at once: the base grid
        ''' of Mono loses itself in a pending new row of a data view.
        ''' </summary>
        Private _AddingRow As Boolean

        Protected Overrides Function SetCurrentCellAddressCore(columnIndex As Integer, rowIndex As Integer, setAnchorCellAddress As Boolean, validateCurrentCell As Boolean, throughMouseClick As Boolean) As Boolean
            If rowIndex >= 0 AndAlso rowIndex = NewRowIndex AndAlso DataSource IsNot Nothing AndAlso BindingContext IsNot Nothing Then
                ' The list moves its position to the added row while adding it; that move is ignored.
                If _AddingRow Then Return False
                Dim Manager As CurrencyManager = CType(BindingContext(DataSource, DataMember), CurrencyManager)
                ' A row of the view still in edit breaks the view when another row is added.
                If IsCurrentCellInEditMode AndAlso Not EndEdit() Then Return False
                Manager.EndCurrentEdit()
                _AddingRow = True
                Dim Table As System.Data.DataTable = CType(Manager.List, System.Data.DataView).Table
                Dim NewRow As System.Data.DataRow = Table.NewRow()
                Table.Rows.Add(NewRow)
                Manager.Refresh()
                _AddingRow = False
                rowIndex = Rows.Cast(Of DataGridViewRow)().First(Function(Row) TypeOf Row.DataBoundItem Is System.Data.DataRowView AndAlso CType(Row.DataBoundItem, System.Data.DataRowView).Row Is NewRow).Index
            End If
            Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        End Function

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
