<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSELVEVELDebtors
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSELVEVELDebtors))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonExportDebtorsExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonExportDebtorsCSV = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonHideColumns = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonResetExportDates = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonExcludeAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonExcludeDebtor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonDeleteDebtor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonCopyDebtor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonSetObligoNo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonRemoveFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonSetFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabelFilter = New System.Windows.Forms.ToolStripLabel()
        Me.DataGridview1 = New dekodiUniversal.DataGridview()
        Me.ToolStripButtonSetAllReworked = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonExportDebtorsExcel, Me.ToolStripButtonExportDebtorsCSV, Me.ToolStripSeparator1, Me.ToolStripButtonHideColumns, Me.ToolStripSeparator4, Me.ToolStripButtonResetExportDates, Me.ToolStripButtonExcludeAll, Me.ToolStripButtonExcludeDebtor, Me.ToolStripSeparator2, Me.ToolStripButtonDeleteDebtor, Me.ToolStripButtonCopyDebtor, Me.ToolStripButtonSetObligoNo, Me.ToolStripButtonSetAllReworked, Me.ToolStripSeparator3, Me.ToolStripButtonRemoveFilter, Me.ToolStripButtonSetFilter, Me.ToolStripLabelFilter})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(734, 46)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonExportDebtorsExcel
        '
        Me.ToolStripButtonExportDebtorsExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExportDebtorsExcel.Image = CType(resources.GetObject("ToolStripButtonExportDebtorsExcel.Image"), System.Drawing.Image)
        Me.ToolStripButtonExportDebtorsExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExportDebtorsExcel.Name = "ToolStripButtonExportDebtorsExcel"
        Me.ToolStripButtonExportDebtorsExcel.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonExportDebtorsExcel.Text = "ToolStripButton1"
        Me.ToolStripButtonExportDebtorsExcel.ToolTipText = "Exportiert alle Debitoren nach Excel"
        '
        'ToolStripButtonExportDebtorsCSV
        '
        Me.ToolStripButtonExportDebtorsCSV.Image = CType(resources.GetObject("ToolStripButtonExportDebtorsCSV.Image"), System.Drawing.Image)
        Me.ToolStripButtonExportDebtorsCSV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExportDebtorsCSV.Name = "ToolStripButtonExportDebtorsCSV"
        Me.ToolStripButtonExportDebtorsCSV.Size = New System.Drawing.Size(68, 43)
        Me.ToolStripButtonExportDebtorsCSV.Text = "CSV"
        Me.ToolStripButtonExportDebtorsCSV.ToolTipText = "Exportiert die Debitoren zu direkten Übermittlung an SELVEVEL im CSV-Format"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 46)
        '
        'ToolStripButtonHideColumns
        '
        Me.ToolStripButtonHideColumns.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonHideColumns.Image = CType(resources.GetObject("ToolStripButtonHideColumns.Image"), System.Drawing.Image)
        Me.ToolStripButtonHideColumns.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonHideColumns.Name = "ToolStripButtonHideColumns"
        Me.ToolStripButtonHideColumns.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonHideColumns.Text = "ToolStripButtonHideColumns"
        Me.ToolStripButtonHideColumns.ToolTipText = "Blendet selten benötigte Spalten ein bzw. aus."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 46)
        '
        'ToolStripButtonResetExportDates
        '
        Me.ToolStripButtonResetExportDates.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonResetExportDates.Image = CType(resources.GetObject("ToolStripButtonResetExportDates.Image"), System.Drawing.Image)
        Me.ToolStripButtonResetExportDates.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonResetExportDates.Name = "ToolStripButtonResetExportDates"
        Me.ToolStripButtonResetExportDates.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonResetExportDates.Text = "ToolStripButton1"
        Me.ToolStripButtonResetExportDates.ToolTipText = "Setzt das Exportdatum aller Debitoren zurück, so dass diese erneut exportiert wer" &
    "den können."
        '
        'ToolStripButtonExcludeAll
        '
        Me.ToolStripButtonExcludeAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExcludeAll.Image = CType(resources.GetObject("ToolStripButtonExcludeAll.Image"), System.Drawing.Image)
        Me.ToolStripButtonExcludeAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExcludeAll.Name = "ToolStripButtonExcludeAll"
        Me.ToolStripButtonExcludeAll.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonExcludeAll.Text = "ToolStripButton1"
        Me.ToolStripButtonExcludeAll.ToolTipText = "Setzt ALLE Debitoren auf die Kontenausschlussliste"
        '
        'ToolStripButtonExcludeDebtor
        '
        Me.ToolStripButtonExcludeDebtor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonExcludeDebtor.Image = CType(resources.GetObject("ToolStripButtonExcludeDebtor.Image"), System.Drawing.Image)
        Me.ToolStripButtonExcludeDebtor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonExcludeDebtor.Name = "ToolStripButtonExcludeDebtor"
        Me.ToolStripButtonExcludeDebtor.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonExcludeDebtor.ToolTipText = "Setzt den aktuellen Debitor auf die Konten-Ausschlussliste"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 46)
        '
        'ToolStripButtonDeleteDebtor
        '
        Me.ToolStripButtonDeleteDebtor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDeleteDebtor.Image = CType(resources.GetObject("ToolStripButtonDeleteDebtor.Image"), System.Drawing.Image)
        Me.ToolStripButtonDeleteDebtor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonDeleteDebtor.Name = "ToolStripButtonDeleteDebtor"
        Me.ToolStripButtonDeleteDebtor.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonDeleteDebtor.Text = "ToolStripButton1"
        Me.ToolStripButtonDeleteDebtor.ToolTipText = "Löscht den aktuellen Debitor"
        '
        'ToolStripButtonCopyDebtor
        '
        Me.ToolStripButtonCopyDebtor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonCopyDebtor.Image = CType(resources.GetObject("ToolStripButtonCopyDebtor.Image"), System.Drawing.Image)
        Me.ToolStripButtonCopyDebtor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonCopyDebtor.Name = "ToolStripButtonCopyDebtor"
        Me.ToolStripButtonCopyDebtor.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonCopyDebtor.Text = "ToolStripButton1"
        Me.ToolStripButtonCopyDebtor.ToolTipText = "Debitor für Zuweisung eines anderes Obligos kopieren"
        '
        'ToolStripButtonSetObligoNo
        '
        Me.ToolStripButtonSetObligoNo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSetObligoNo.Image = CType(resources.GetObject("ToolStripButtonSetObligoNo.Image"), System.Drawing.Image)
        Me.ToolStripButtonSetObligoNo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSetObligoNo.Name = "ToolStripButtonSetObligoNo"
        Me.ToolStripButtonSetObligoNo.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonSetObligoNo.Text = "ToolStripButton1"
        Me.ToolStripButtonSetObligoNo.ToolTipText = "Weist allen Debitoren das selbe Obligo zu."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 46)
        '
        'ToolStripButtonRemoveFilter
        '
        Me.ToolStripButtonRemoveFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRemoveFilter.Image = CType(resources.GetObject("ToolStripButtonRemoveFilter.Image"), System.Drawing.Image)
        Me.ToolStripButtonRemoveFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonRemoveFilter.Name = "ToolStripButtonRemoveFilter"
        Me.ToolStripButtonRemoveFilter.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonRemoveFilter.Text = "ToolStripButtonRemoveFilter"
        Me.ToolStripButtonRemoveFilter.ToolTipText = "Alle Debitoren anzeigen"
        '
        'ToolStripButtonSetFilter
        '
        Me.ToolStripButtonSetFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSetFilter.Image = CType(resources.GetObject("ToolStripButtonSetFilter.Image"), System.Drawing.Image)
        Me.ToolStripButtonSetFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSetFilter.Name = "ToolStripButtonSetFilter"
        Me.ToolStripButtonSetFilter.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonSetFilter.Text = "ToolStripButton1"
        Me.ToolStripButtonSetFilter.ToolTipText = "Nur fehlerhafte oder nachzubearbeitende und noch nicht exportiereDebitoren anzeig" &
    "en"
        '
        'ToolStripLabelFilter
        '
        Me.ToolStripLabelFilter.Name = "ToolStripLabelFilter"
        Me.ToolStripLabelFilter.Size = New System.Drawing.Size(0, 43)
        '
        'DataGridview1
        '
        Me.DataGridview1.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridview1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridview1.Location = New System.Drawing.Point(0, 46)
        Me.DataGridview1.Name = "DataGridview1"
        Me.DataGridview1.OpenCombosOnCellMouseClick = True
        Me.DataGridview1.Size = New System.Drawing.Size(734, 256)
        Me.DataGridview1.TabIndex = 1
        '
        'ToolStripButtonSetAllReworked
        '
        Me.ToolStripButtonSetAllReworked.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSetAllReworked.Image = CType(resources.GetObject("ToolStripButtonSetAllReworked.Image"), System.Drawing.Image)
        Me.ToolStripButtonSetAllReworked.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSetAllReworked.Name = "ToolStripButtonSetAllReworked"
        Me.ToolStripButtonSetAllReworked.Size = New System.Drawing.Size(40, 43)
        Me.ToolStripButtonSetAllReworked.Text = "ToolStripButtonSetDebtorsReworked"
        Me.ToolStripButtonSetAllReworked.ToolTipText = "Setzt alle zu bearbeitenden und fehlerfreien Debitoren auf ""bearbeitet"""
        '
        'frmSELVEVELDebtors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(734, 302)
        Me.Controls.Add(Me.DataGridview1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmSELVEVELDebtors"
        Me.Text = "frmSELVEVELDebtors"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.DataGridview1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents DataGridview1 As dekodiUniversal.DataGridview
    Friend WithEvents ToolStripButtonExportDebtorsExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonExportDebtorsCSV As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonExcludeAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonExcludeDebtor As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonResetExportDates As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonCopyDebtor As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonSetObligoNo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDeleteDebtor As ToolStripButton
    Friend WithEvents ToolStripButtonRemoveFilter As ToolStripButton
    Friend WithEvents ToolStripButtonSetFilter As ToolStripButton
    Friend WithEvents ToolStripLabelFilter As ToolStripLabel
    Friend WithEvents ToolStripButtonHideColumns As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStripButtonSetAllReworked As ToolStripButton
End Class
