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
