<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSELVEVELOps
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonExportOPs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonExcludeOP = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabelObligo = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripComboBoxObligo = New System.Windows.Forms.ToolStripComboBox()
        Me.DataGridview1 = New dekodiUniversal.DataGridview()
        Me.DataGridview2 = New dekodiUniversal.DataGridview()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridview2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonExportOPs, Me.ToolStripButtonExcludeOP, Me.ToolStripSeparator1, Me.ToolStripLabelObligo, Me.ToolStripComboBoxObligo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(760, 46)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonExportOPs
        '
        Me.ToolStripButtonExportOPs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExportOPs.Image = Global.SELVEVEL.My.Resources.Resources.saveHS
        Me.ToolStripButtonExportOPs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExportOPs.Name = "ToolStripButtonExportOPs"
        Me.ToolStripButtonExportOPs.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonExportOPs.Text = "ToolStripButtonExportOPs"
        Me.ToolStripButtonExportOPs.ToolTipText = "OPs an SELVEVEL exportieren und Meldungsfax erstellen"
        '
        'ToolStripButtonExcludeOP
        '
        Me.ToolStripButtonExcludeOP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExcludeOP.Image = Global.SELVEVEL.My.Resources.Resources.DeleteHS
        Me.ToolStripButtonExcludeOP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExcludeOP.Name = "ToolStripButtonExcludeOP"
        Me.ToolStripButtonExcludeOP.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonExcludeOP.Text = "ToolStripButtonExcludeOP"
        Me.ToolStripButtonExcludeOP.ToolTipText = "Gewählten OP manuell ausschließen (gilt als übermittelt)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 46)
        '
        'ToolStripLabelObligo
        '
        Me.ToolStripLabelObligo.Name = "ToolStripLabelObligo"
        Me.ToolStripLabelObligo.Size = New System.Drawing.Size(48, 43)
        Me.ToolStripLabelObligo.Text = "Obligo:"
        '
        'ToolStripComboBoxObligo
        '
        Me.ToolStripComboBoxObligo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxObligo.Name = "ToolStripComboBoxObligo"
        Me.ToolStripComboBoxObligo.Size = New System.Drawing.Size(100, 46)
        Me.ToolStripComboBoxObligo.ToolTipText = "Nur die OPs eines Obligos anzeigen"
        '
        'DataGridview1
        '
        Me.DataGridview1.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridview1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridview1.Location = New System.Drawing.Point(0, 46)
        Me.DataGridview1.Name = "DataGridview1"
        Me.DataGridview1.OpenCombosOnCellMouseClick = True
        Me.DataGridview1.Size = New System.Drawing.Size(760, 279)
        Me.DataGridview1.TabIndex = 1
        '
        'DataGridview2
        '
        Me.DataGridview2.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridview2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridview2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DataGridview2.Location = New System.Drawing.Point(0, 325)
        Me.DataGridview2.Name = "DataGridview2"
        Me.DataGridview2.OpenCombosOnCellMouseClick = True
        Me.DataGridview2.Size = New System.Drawing.Size(760, 130)
        Me.DataGridview2.TabIndex = 2
        '
        'frmSELVEVELOps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(760, 455)
        Me.Controls.Add(Me.DataGridview1)
        Me.Controls.Add(Me.DataGridview2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmSELVEVELOps"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "SELVEVEL OPs"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridview2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButtonExportOPs As ToolStripButton
    Friend WithEvents ToolStripButtonExcludeOP As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripLabelObligo As ToolStripLabel
    Friend WithEvents ToolStripComboBoxObligo As ToolStripComboBox
    Friend WithEvents DataGridview1 As dekodiUniversal.DataGridview
    Friend WithEvents DataGridview2 As dekodiUniversal.DataGridview
End Class
