<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDFBOPExportBalanceHeaders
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
        Me.ToolStripButtonExportBalance = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabelValueDate = New System.Windows.Forms.ToolStripLabel()
        Me.DateTimePickerValueDate = New System.Windows.Forms.DateTimePicker()
        Me.ToolStripControlHostValueDate = New System.Windows.Forms.ToolStripControlHost(Me.DateTimePickerValueDate)
        Me.DataGridview1 = New ixnoviaUniversal.DataGridview()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonExportBalance, Me.ToolStripSeparator1, Me.ToolStripLabelValueDate, Me.ToolStripControlHostValueDate})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(658, 46)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonExportBalance
        '
        Me.ToolStripButtonExportBalance.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExportBalance.Image = Global.SELVEVEL.My.Resources.Resources.saveHS
        Me.ToolStripButtonExportBalance.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExportBalance.Name = "ToolStripButtonExportBalance"
        Me.ToolStripButtonExportBalance.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonExportBalance.Text = "ToolStripButtonExportBalance"
        Me.ToolStripButtonExportBalance.ToolTipText = "OP-Ausgleich des gewählten OP-Exports als DATEV-Buchungsdateien exportieren"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 46)
        '
        'ToolStripLabelValueDate
        '
        Me.ToolStripLabelValueDate.Name = "ToolStripLabelValueDate"
        Me.ToolStripLabelValueDate.Size = New System.Drawing.Size(80, 43)
        Me.ToolStripLabelValueDate.Text = "Valutadatum:"
        '
        'DateTimePickerValueDate
        '
        Me.DateTimePickerValueDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerValueDate.Name = "DateTimePickerValueDate"
        Me.DateTimePickerValueDate.Size = New System.Drawing.Size(110, 23)
        '
        'ToolStripControlHostValueDate
        '
        Me.ToolStripControlHostValueDate.Name = "ToolStripControlHostValueDate"
        Me.ToolStripControlHostValueDate.Size = New System.Drawing.Size(110, 43)
        '
        'DataGridview1
        '
        Me.DataGridview1.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridview1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridview1.Location = New System.Drawing.Point(0, 46)
        Me.DataGridview1.Name = "DataGridview1"
        Me.DataGridview1.OpenCombosOnCellMouseClick = True
        Me.DataGridview1.Size = New System.Drawing.Size(658, 269)
        Me.DataGridview1.TabIndex = 1
        '
        'frmDFBOPExportBalanceHeaders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(658, 315)
        Me.Controls.Add(Me.DataGridview1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmDFBOPExportBalanceHeaders"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "OP-Ausgleichsdaten"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButtonExportBalance As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripLabelValueDate As ToolStripLabel
    Friend WithEvents DateTimePickerValueDate As DateTimePicker
    Friend WithEvents ToolStripControlHostValueDate As ToolStripControlHost
    Friend WithEvents DataGridview1 As ixnoviaUniversal.DataGridview
End Class
