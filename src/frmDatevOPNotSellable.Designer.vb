<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatevOPNotSellable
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatevOPNotSellable))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonExportToExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonRemoveFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonSetFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabelFilter = New System.Windows.Forms.ToolStripLabel()
        Me.DataGridview1 = New dekodiUniversal.DataGridview()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonExportToExcel, Me.ToolStripSeparator1, Me.ToolStripButtonRemoveFilter, Me.ToolStripButtonSetFilter, Me.ToolStripLabelFilter})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(341, 40)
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
        Me.ToolStripButtonExportToExcel.ToolTipText = "Exportiert die nicht verkäuflichen offenen Posten nach Excel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 40)
        '
        'ToolStripButtonRemoveFilter
        '
        Me.ToolStripButtonRemoveFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRemoveFilter.Image = CType(resources.GetObject("ToolStripButtonRemoveFilter.Image"), System.Drawing.Image)
        Me.ToolStripButtonRemoveFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonRemoveFilter.Name = "ToolStripButtonRemoveFilter"
        Me.ToolStripButtonRemoveFilter.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonRemoveFilter.Text = "ToolStripButtonRemoveFilter"
        Me.ToolStripButtonRemoveFilter.ToolTipText = "Alle Ops anzeigen"
        '
        'ToolStripButtonSetFilter
        '
        Me.ToolStripButtonSetFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSetFilter.Image = CType(resources.GetObject("ToolStripButtonSetFilter.Image"), System.Drawing.Image)
        Me.ToolStripButtonSetFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSetFilter.Name = "ToolStripButtonSetFilter"
        Me.ToolStripButtonSetFilter.Size = New System.Drawing.Size(40, 37)
        Me.ToolStripButtonSetFilter.Text = "ToolStripButton1"
        Me.ToolStripButtonSetFilter.ToolTipText = "Nur fehlerhafte Ops anzeigen"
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
        Me.DataGridview1.Size = New System.Drawing.Size(341, 275)
        Me.DataGridview1.TabIndex = 1
        '
        'frmDatevOPNotSellable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(341, 315)
        Me.Controls.Add(Me.DataGridview1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmDatevOPNotSellable"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmDatevOPNotSellable"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonExportToExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents DataGridview1 As dekodiUniversal.DataGridview
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonRemoveFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonSetFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabelFilter As System.Windows.Forms.ToolStripLabel
End Class
