''' <summary>
''' Internal dialog that shows the tables of a DataSet (base or session), one table at a time.
''' </summary>
Friend Class frmInternalTables

    Private _DataSet As DataSet = Nothing

    ''' <summary>
    ''' Standard constructor - prepares instances of form
    ''' </summary>
    Friend Sub New(ByVal DataSet As DataSet)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _DataSet = DataSet
        Me.Text = "Interne Tabellen: " & _DataSet.DataSetName

        ' The tables are offered by name in the order of the DataSet.
        For Each Table As DataTable In _DataSet.Tables
            ComboBoxTables.Items.Add(Table.TableName)
        Next

    End Sub

    Private Sub frmInternalTables_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If ComboBoxTables.Items.Count > 0 Then
            ComboBoxTables.SelectedIndex = 0
        End If
    End Sub

    Private Sub ComboBoxTables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTables.SelectedIndexChanged
        If ComboBoxTables.SelectedIndex < 0 Then Exit Sub
        Dim Table As DataTable = _DataSet.Tables(ComboBoxTables.SelectedItem.ToString)
        DataGridView1.DataSource = Table
        LabelRowCount.Text = Table.Rows.Count.ToString & " Zeilen"
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Handling this event suppresses the grid's default error dialog.
        e.Cancel = True
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
