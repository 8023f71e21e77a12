<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatevDebtorsNotSellable
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatevDebtorsNotSellable))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonExportToExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonHideColumns = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonExcludeAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonExcludeDebtor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonRemoveFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonSetFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabelFilter = New System.Windows.Forms.ToolStripLabel()
        Me.DataGridview1 = New ixnoviaUniversal.DataGridview()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonExportToExcel, Me.ToolStripSeparator1, Me.ToolStripButtonHideColumns, Me.ToolStripSeparator3, Me.ToolStripButtonExcludeAll, Me.ToolStripButtonExcludeDebtor, Me.ToolStripSeparator2, Me.ToolStripButtonRemoveFilter, Me.ToolStripButtonSetFilter, Me.ToolStripLabelFilter})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1727, 40)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonExportToExcel
        '
        Me.ToolStripButtonExportToExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExportToExcel.Image = CType(resources.GetObject("ToolStripButtonExportToExcel.Image"), System.Drawing.Image)
        Me.ToolStripButtonExportToExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExportToExcel.Name = "ToolStripButtonExportToExcel"
        Me.ToolStripButtonExportToExcel.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonExportToExcel.Text = "ToolStripButtonExportToExcel"
        Me.ToolStripButtonExportToExcel.ToolTipText = "Exportiert die nicht übertragbaren offenen Posten nach Excel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 40)
        '
        'ToolStripButtonHideColumns
        '
        Me.ToolStripButtonHideColumns.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonHideColumns.Image = CType(resources.GetObject("ToolStripButtonHideColumns.Image"), System.Drawing.Image)
        Me.ToolStripButtonHideColumns.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonHideColumns.Name = "ToolStripButtonHideColumns"
        Me.ToolStripButtonHideColumns.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonHideColumns.Text = "ToolStripButton1"
        Me.ToolStripButtonHideColumns.ToolTipText = "Blendet selten benötigte Spalten ein bzw. aus."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 40)
        '
        'ToolStripButtonExcludeAll
        '
        Me.ToolStripButtonExcludeAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExcludeAll.Image = CType(resources.GetObject("ToolStripButtonExcludeAll.Image"), System.Drawing.Image)
        Me.ToolStripButtonExcludeAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExcludeAll.Name = "ToolStripButtonExcludeAll"
        Me.ToolStripButtonExcludeAll.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonExcludeAll.Text = "ToolStripButtonExcludeAll"
        Me.ToolStripButtonExcludeAll.ToolTipText = "Setzt ALLE Debitoren auf die Kontenausschlussliste"
        '
        'ToolStripButtonExcludeDebtor
        '
        Me.ToolStripButtonExcludeDebtor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExcludeDebtor.Image = CType(resources.GetObject("ToolStripButtonExcludeDebtor.Image"), System.Drawing.Image)
        Me.ToolStripButtonExcludeDebtor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExcludeDebtor.Name = "ToolStripButtonExcludeDebtor"
        Me.ToolStripButtonExcludeDebtor.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonExcludeDebtor.Text = "ToolStripButtonExcludeDebtor"
        Me.ToolStripButtonExcludeDebtor.ToolTipText = "Setzt den ausgewählten Debitor auf die Kontenausschlussliste (F5)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 40)
        '
        'ToolStripButtonRemoveFilter
        '
        Me.ToolStripButtonRemoveFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRemoveFilter.Image = CType(resources.GetObject("ToolStripButtonRemoveFilter.Image"), System.Drawing.Image)
        Me.ToolStripButtonRemoveFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonRemoveFilter.Name = "ToolStripButtonRemoveFilter"
        Me.ToolStripButtonRemoveFilter.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonRemoveFilter.Text = "ToolStripButtonRemoveFilter"
        Me.ToolStripButtonRemoveFilter.ToolTipText = "Alle Debitoren anzeigen"
        '
        'ToolStripButtonSetFilter
        '
        Me.ToolStripButtonSetFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSetFilter.Image = CType(resources.GetObject("ToolStripButtonSetFilter.Image"), System.Drawing.Image)
        Me.ToolStripButtonSetFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSetFilter.Name = "ToolStripButtonSetFilter"
        Me.ToolStripButtonSetFilter.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonSetFilter.Text = "ToolStripButton1"
        Me.ToolStripButtonSetFilter.ToolTipText = "Nur fehlerhafte Debitoren anzeigen"
        '
        'ToolStripLabelFilter
        '
        Me.ToolStripLabelFilter.Name = "ToolStripLabelFilter"
        Me.ToolStripLabelFilter.Size = New System.Drawing.Size(0, 37)
        '
        'DataGridview1
        '
        Me.DataGridview1.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridview1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridview1.Location = New System.Drawing.Point(0, 40)
        Me.DataGridview1.Name = "DataGridview1"
        Me.DataGridview1.OpenCombosOnCellMouseClick = True
        Me.DataGridview1.Size = New System.Drawing.Size(1727, 441)
        Me.DataGridview1.TabIndex = 1
        '
        'frmDatevDebtorsNotSellable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1727, 481)
        Me.Controls.Add(Me.DataGridview1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmDatevDebtorsNotSellable"
        Me.Text = "frmDatevDebtorsNotSellable"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButtonExportToExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripButtonExcludeAll As ToolStripButton
    Friend WithEvents ToolStripButtonExcludeDebtor As ToolStripButton
    Friend WithEvents DataGridview1 As ixnoviaUniversal.DataGridview
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripButtonRemoveFilter As ToolStripButton
    Friend WithEvents ToolStripButtonSetFilter As ToolStripButton
    Friend WithEvents ToolStripLabelFilter As ToolStripLabel
    Friend WithEvents ToolStripButtonHideColumns As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
End Class
