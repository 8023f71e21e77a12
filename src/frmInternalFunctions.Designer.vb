<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInternalFunctions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonShowBaseDataSet = New System.Windows.Forms.Button()
        Me.ButtonDeleteWithoutSettings = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.chkIgnoreLicence = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonSetAllReworked = New System.Windows.Forms.Button()
        Me.CheckBoxDebugDatevCalls = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ButtonReadSELVEVELDebtors = New System.Windows.Forms.Button()
        Me.ButtonSetAllToSended = New System.Windows.Forms.Button()
        Me.ButtonTest = New System.Windows.Forms.Button()
        Me.ButtonRebuildSELVEVELDebtors = New System.Windows.Forms.Button()
        Me.ButtonClearOffSELVEVELDebtors = New System.Windows.Forms.Button()
        Me.ButtonShowSessionDataset = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LabelDatebasePath = New System.Windows.Forms.Label()
        Me.ButtonChangeMaximumMandates = New System.Windows.Forms.Button()
        Me.ButtonExportBaseDataSetSchema = New System.Windows.Forms.Button()
        Me.ButtonExportSessionDataset = New System.Windows.Forms.Button()
        Me.ButtonUnlockXMLFiles = New System.Windows.Forms.Button()
        Me.ButtonSetSELVEVELDebtorsSended = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkActivateASPModeFromStart = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ButtonShowBaseDataSet
        '
        Me.ButtonShowBaseDataSet.Location = New System.Drawing.Point(14, 31)
        Me.ButtonShowBaseDataSet.Name = "ButtonShowBaseDataSet"
        Me.ButtonShowBaseDataSet.Size = New System.Drawing.Size(237, 37)
        Me.ButtonShowBaseDataSet.TabIndex = 0
        Me.ButtonShowBaseDataSet.Text = "Base-Dataset anzeigen"
        Me.ButtonShowBaseDataSet.UseVisualStyleBackColor = True
        '
        'ButtonDeleteWithoutSettings
        '
        Me.ButtonDeleteWithoutSettings.Location = New System.Drawing.Point(13, 143)
        Me.ButtonDeleteWithoutSettings.Name = "ButtonDeleteWithoutSettings"
        Me.ButtonDeleteWithoutSettings.Size = New System.Drawing.Size(237, 37)
        Me.ButtonDeleteWithoutSettings.TabIndex = 2
        Me.ButtonDeleteWithoutSettings.Text = "Löschen (außer Einstellungen)"
        Me.ButtonDeleteWithoutSettings.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(804, 504)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(78, 27)
        Me.OK_Button.TabIndex = 4
        Me.OK_Button.Text = "OK"
        '
        'chkIgnoreLicence
        '
        Me.chkIgnoreLicence.AutoSize = True
        Me.chkIgnoreLicence.Location = New System.Drawing.Point(323, 357)
        Me.chkIgnoreLicence.Name = "chkIgnoreLicence"
        Me.chkIgnoreLicence.Size = New System.Drawing.Size(15, 14)
        Me.chkIgnoreLicence.TabIndex = 15
        Me.chkIgnoreLicence.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkIgnoreLicence.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(175, 355)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 15)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Lizenzprüfung ignorieren:"
        '
        'ButtonSetAllReworked
        '
        Me.ButtonSetAllReworked.Location = New System.Drawing.Point(278, 31)
        Me.ButtonSetAllReworked.Name = "ButtonSetAllReworked"
        Me.ButtonSetAllReworked.Size = New System.Drawing.Size(273, 37)
        Me.ButtonSetAllReworked.TabIndex = 5
        Me.ButtonSetAllReworked.Text = "Alle auf bearbeitet setzen"
        Me.ButtonSetAllReworked.UseVisualStyleBackColor = True
        '
        'CheckBoxDebugDatevCalls
        '
        Me.CheckBoxDebugDatevCalls.AutoSize = True
        Me.CheckBoxDebugDatevCalls.Location = New System.Drawing.Point(323, 388)
        Me.CheckBoxDebugDatevCalls.Name = "CheckBoxDebugDatevCalls"
        Me.CheckBoxDebugDatevCalls.Size = New System.Drawing.Size(15, 14)
        Me.CheckBoxDebugDatevCalls.TabIndex = 17
        Me.CheckBoxDebugDatevCalls.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 388)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(308, 15)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Datev KrExport Aufrufe in Zwischenablage protokollieren:"
        '
        'ButtonReadSELVEVELDebtors
        '
        Me.ButtonReadSELVEVELDebtors.Location = New System.Drawing.Point(278, 85)
        Me.ButtonReadSELVEVELDebtors.Name = "ButtonReadSELVEVELDebtors"
        Me.ButtonReadSELVEVELDebtors.Size = New System.Drawing.Size(273, 37)
        Me.ButtonReadSELVEVELDebtors.TabIndex = 6
        Me.ButtonReadSELVEVELDebtors.Text = "SELVEVEL-Debitorenstamm einlesen"
        Me.ButtonReadSELVEVELDebtors.UseVisualStyleBackColor = True
        '
        'ButtonSetAllToSended
        '
        Me.ButtonSetAllToSended.Location = New System.Drawing.Point(278, 143)
        Me.ButtonSetAllToSended.Name = "ButtonSetAllToSended"
        Me.ButtonSetAllToSended.Size = New System.Drawing.Size(273, 37)
        Me.ButtonSetAllToSended.TabIndex = 7
        Me.ButtonSetAllToSended.Text = "Alle OPs auf gesendet setzen"
        Me.ButtonSetAllToSended.UseVisualStyleBackColor = True
        '
        'ButtonTest
        '
        Me.ButtonTest.Location = New System.Drawing.Point(587, 31)
        Me.ButtonTest.Name = "ButtonTest"
        Me.ButtonTest.Size = New System.Drawing.Size(273, 37)
        Me.ButtonTest.TabIndex = 11
        Me.ButtonTest.Text = "Test"
        Me.ButtonTest.UseVisualStyleBackColor = True
        '
        'ButtonRebuildSELVEVELDebtors
        '
        Me.ButtonRebuildSELVEVELDebtors.Location = New System.Drawing.Point(278, 197)
        Me.ButtonRebuildSELVEVELDebtors.Name = "ButtonRebuildSELVEVELDebtors"
        Me.ButtonRebuildSELVEVELDebtors.Size = New System.Drawing.Size(273, 37)
        Me.ButtonRebuildSELVEVELDebtors.TabIndex = 8
        Me.ButtonRebuildSELVEVELDebtors.Text = "SELVEVEL-Debitoren rekonstruieren"
        Me.ButtonRebuildSELVEVELDebtors.UseVisualStyleBackColor = True
        '
        'ButtonClearOffSELVEVELDebtors
        '
        Me.ButtonClearOffSELVEVELDebtors.Location = New System.Drawing.Point(278, 249)
        Me.ButtonClearOffSELVEVELDebtors.Name = "ButtonClearOffSELVEVELDebtors"
        Me.ButtonClearOffSELVEVELDebtors.Size = New System.Drawing.Size(273, 37)
        Me.ButtonClearOffSELVEVELDebtors.TabIndex = 9
        Me.ButtonClearOffSELVEVELDebtors.Text = "SELVEVEL Debitoren bereiningen"
        Me.ButtonClearOffSELVEVELDebtors.UseVisualStyleBackColor = True
        '
        'ButtonShowSessionDataset
        '
        Me.ButtonShowSessionDataset.Location = New System.Drawing.Point(12, 85)
        Me.ButtonShowSessionDataset.Name = "ButtonShowSessionDataset"
        Me.ButtonShowSessionDataset.Size = New System.Drawing.Size(237, 37)
        Me.ButtonShowSessionDataset.TabIndex = 1
        Me.ButtonShowSessionDataset.Text = "Session-Dataset anzeigen"
        Me.ButtonShowSessionDataset.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 469)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(172, 15)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Aktuelles Database-Verzeichnis:"
        '
        'LabelDatebasePath
        '
        Me.LabelDatebasePath.Location = New System.Drawing.Point(190, 469)
        Me.LabelDatebasePath.Name = "LabelDatebasePath"
        Me.LabelDatebasePath.Size = New System.Drawing.Size(691, 15)
        Me.LabelDatebasePath.TabIndex = 21
        Me.LabelDatebasePath.Text = "Label4"
        '
        'ButtonChangeMaximumMandates
        '
        Me.ButtonChangeMaximumMandates.Location = New System.Drawing.Point(12, 249)
        Me.ButtonChangeMaximumMandates.Name = "ButtonChangeMaximumMandates"
        Me.ButtonChangeMaximumMandates.Size = New System.Drawing.Size(237, 37)
        Me.ButtonChangeMaximumMandates.TabIndex = 4
        Me.ButtonChangeMaximumMandates.Text = "Anzahl der zulässigen Mandanten ändern"
        Me.ButtonChangeMaximumMandates.UseVisualStyleBackColor = True
        '
        'ButtonExportBaseDataSetSchema
        '
        Me.ButtonExportBaseDataSetSchema.Location = New System.Drawing.Point(587, 85)
        Me.ButtonExportBaseDataSetSchema.Name = "ButtonExportBaseDataSetSchema"
        Me.ButtonExportBaseDataSetSchema.Size = New System.Drawing.Size(273, 37)
        Me.ButtonExportBaseDataSetSchema.TabIndex = 12
        Me.ButtonExportBaseDataSetSchema.Text = "Base-Dataset-Schema exportieren"
        Me.ButtonExportBaseDataSetSchema.UseVisualStyleBackColor = True
        '
        'ButtonExportSessionDataset
        '
        Me.ButtonExportSessionDataset.Location = New System.Drawing.Point(587, 143)
        Me.ButtonExportSessionDataset.Name = "ButtonExportSessionDataset"
        Me.ButtonExportSessionDataset.Size = New System.Drawing.Size(273, 37)
        Me.ButtonExportSessionDataset.TabIndex = 13
        Me.ButtonExportSessionDataset.Text = "Session-Dataset-Schema exportieren"
        Me.ButtonExportSessionDataset.UseVisualStyleBackColor = True
        '
        'ButtonUnlockXMLFiles
        '
        Me.ButtonUnlockXMLFiles.Location = New System.Drawing.Point(15, 197)
        Me.ButtonUnlockXMLFiles.Name = "ButtonUnlockXMLFiles"
        Me.ButtonUnlockXMLFiles.Size = New System.Drawing.Size(237, 37)
        Me.ButtonUnlockXMLFiles.TabIndex = 3
        Me.ButtonUnlockXMLFiles.Text = "XML Sperrdateien zurücksetzen"
        Me.ButtonUnlockXMLFiles.UseVisualStyleBackColor = True
        '
        'ButtonSetSELVEVELDebtorsSended
        '
        Me.ButtonSetSELVEVELDebtorsSended.Location = New System.Drawing.Point(278, 294)
        Me.ButtonSetSELVEVELDebtorsSended.Name = "ButtonSetSELVEVELDebtorsSended"
        Me.ButtonSetSELVEVELDebtorsSended.Size = New System.Drawing.Size(273, 37)
        Me.ButtonSetSELVEVELDebtorsSended.TabIndex = 10
        Me.ButtonSetSELVEVELDebtorsSended.Text = "SELVEVEL Debitoren auf gesendet setzen"
        Me.ButtonSetSELVEVELDebtorsSended.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(133, 418)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(184, 15)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "ASP-Modus beim Start aktivieren:"
        '
        'chkActivateASPModeFromStart
        '
        Me.chkActivateASPModeFromStart.AutoSize = True
        Me.chkActivateASPModeFromStart.Location = New System.Drawing.Point(323, 418)
        Me.chkActivateASPModeFromStart.Name = "chkActivateASPModeFromStart"
        Me.chkActivateASPModeFromStart.Size = New System.Drawing.Size(15, 14)
        Me.chkActivateASPModeFromStart.TabIndex = 19
        Me.chkActivateASPModeFromStart.UseVisualStyleBackColor = True
        '
        'frmInternalFunctions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(896, 545)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkActivateASPModeFromStart)
        Me.Controls.Add(Me.ButtonSetSELVEVELDebtorsSended)
        Me.Controls.Add(Me.ButtonUnlockXMLFiles)
        Me.Controls.Add(Me.ButtonExportSessionDataset)
        Me.Controls.Add(Me.ButtonExportBaseDataSetSchema)
        Me.Controls.Add(Me.ButtonChangeMaximumMandates)
        Me.Controls.Add(Me.LabelDatebasePath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonShowSessionDataset)
        Me.Controls.Add(Me.ButtonClearOffSELVEVELDebtors)
        Me.Controls.Add(Me.ButtonRebuildSELVEVELDebtors)
        Me.Controls.Add(Me.ButtonTest)
        Me.Controls.Add(Me.ButtonSetAllToSended)
        Me.Controls.Add(Me.ButtonReadSELVEVELDebtors)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CheckBoxDebugDatevCalls)
        Me.Controls.Add(Me.ButtonSetAllReworked)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkIgnoreLicence)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.ButtonDeleteWithoutSettings)
        Me.Controls.Add(Me.ButtonShowBaseDataSet)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInternalFunctions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Interne Funktionen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonShowBaseDataSet As System.Windows.Forms.Button
    Friend WithEvents ButtonDeleteWithoutSettings As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents chkIgnoreLicence As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonSetAllReworked As System.Windows.Forms.Button
    Friend WithEvents CheckBoxDebugDatevCalls As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonReadSELVEVELDebtors As System.Windows.Forms.Button
    Friend WithEvents ButtonSetAllToSended As System.Windows.Forms.Button
    Friend WithEvents ButtonTest As System.Windows.Forms.Button
    Friend WithEvents ButtonRebuildSELVEVELDebtors As System.Windows.Forms.Button
    Friend WithEvents ButtonClearOffSELVEVELDebtors As System.Windows.Forms.Button
    Friend WithEvents ButtonShowSessionDataset As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LabelDatebasePath As Label
    Friend WithEvents ButtonChangeMaximumMandates As Button
    Friend WithEvents ButtonExportBaseDataSetSchema As Button
    Friend WithEvents ButtonExportSessionDataset As Button
    Friend WithEvents ButtonUnlockXMLFiles As Button
    Friend WithEvents ButtonSetSELVEVELDebtorsSended As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents chkActivateASPModeFromStart As CheckBox
End Class
