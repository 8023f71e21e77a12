<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMandateSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMandateSettings))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtMandateNamePresentationList = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtLastExportOPPresentationListNo = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBoxSELVEVELFactoringStartDate = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.checkBoxBookStornosAlwaysAsCreditItem = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDeleteOldSELVEVELExportFiles = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSelectOPExportBalancesFolder = New System.Windows.Forms.Button()
        Me.txtOPExportBalancesFolder = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxFactoringyType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSelectFaxWordTemplate = New System.Windows.Forms.Button()
        Me.txtSELVEVELFaxWordTemplateFileName = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.btnSelectSELVEVELExportFolder = New System.Windows.Forms.Button()
        Me.txtSELVEVELExportFolder = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtBoxMandateNo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtBoxMandateName = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBoxBookkeepingSystem = New System.Windows.Forms.ComboBox()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.txtMandateNamePresentationList)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.txtLastExportOPPresentationListNo)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.TextBoxSELVEVELFactoringStartDate)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.checkBoxBookStornosAlwaysAsCreditItem)
        Me.GroupBox2.Controls.Add(Me.CheckBoxDeleteOldSELVEVELExportFiles)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.btnSelectOPExportBalancesFolder)
        Me.GroupBox2.Controls.Add(Me.txtOPExportBalancesFolder)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.ComboBoxFactoringyType)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.btnSelectFaxWordTemplate)
        Me.GroupBox2.Controls.Add(Me.txtSELVEVELFaxWordTemplateFileName)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.btnSelectSELVEVELExportFolder)
        Me.GroupBox2.Controls.Add(Me.txtSELVEVELExportFolder)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(12, 202)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(842, 315)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "SELVEVEL Factoring"
        '
        'txtMandateNamePresentationList
        '
        Me.txtMandateNamePresentationList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMandateNamePresentationList.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMandateNamePresentationList.Location = New System.Drawing.Point(274, 190)
        Me.txtMandateNamePresentationList.Name = "txtMandateNamePresentationList"
        Me.txtMandateNamePresentationList.Size = New System.Drawing.Size(481, 23)
        Me.txtMandateNamePresentationList.TabIndex = 16
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(24, 193)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(227, 15)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Firmenbezeichnung auf Einreichungsliste:"
        '
        'txtLastExportOPPresentationListNo
        '
        Me.txtLastExportOPPresentationListNo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLastExportOPPresentationListNo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastExportOPPresentationListNo.Location = New System.Drawing.Point(274, 161)
        Me.txtLastExportOPPresentationListNo.Name = "txtLastExportOPPresentationListNo"
        Me.txtLastExportOPPresentationListNo.Size = New System.Drawing.Size(39, 23)
        Me.txtLastExportOPPresentationListNo.TabIndex = 14
        Me.txtLastExportOPPresentationListNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(75, 163)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(176, 15)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Nr. der letzten Einreichungsliste:"
        '
        'TextBoxSELVEVELFactoringStartDate
        '
        Me.TextBoxSELVEVELFactoringStartDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxSELVEVELFactoringStartDate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxSELVEVELFactoringStartDate.Location = New System.Drawing.Point(541, 27)
        Me.TextBoxSELVEVELFactoringStartDate.Name = "TextBoxSELVEVELFactoringStartDate"
        Me.TextBoxSELVEVELFactoringStartDate.Size = New System.Drawing.Size(65, 23)
        Me.TextBoxSELVEVELFactoringStartDate.TabIndex = 3
        Me.TextBoxSELVEVELFactoringStartDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(468, 30)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 15)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Beginn am:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(76, 262)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 15)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "Stornos als Gutschrift ausgeben:"
        '
        'checkBoxBookStornosAlwaysAsCreditItem
        '
        Me.checkBoxBookStornosAlwaysAsCreditItem.AutoSize = True
        Me.checkBoxBookStornosAlwaysAsCreditItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.checkBoxBookStornosAlwaysAsCreditItem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkBoxBookStornosAlwaysAsCreditItem.Location = New System.Drawing.Point(275, 263)
        Me.checkBoxBookStornosAlwaysAsCreditItem.Name = "checkBoxBookStornosAlwaysAsCreditItem"
        Me.checkBoxBookStornosAlwaysAsCreditItem.Size = New System.Drawing.Size(12, 11)
        Me.checkBoxBookStornosAlwaysAsCreditItem.TabIndex = 20
        Me.checkBoxBookStornosAlwaysAsCreditItem.UseVisualStyleBackColor = True
        '
        'CheckBoxDeleteOldSELVEVELExportFiles
        '
        Me.CheckBoxDeleteOldSELVEVELExportFiles.AutoSize = True
        Me.CheckBoxDeleteOldSELVEVELExportFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxDeleteOldSELVEVELExportFiles.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxDeleteOldSELVEVELExportFiles.Location = New System.Drawing.Point(275, 236)
        Me.CheckBoxDeleteOldSELVEVELExportFiles.Name = "CheckBoxDeleteOldSELVEVELExportFiles"
        Me.CheckBoxDeleteOldSELVEVELExportFiles.Size = New System.Drawing.Size(12, 11)
        Me.CheckBoxDeleteOldSELVEVELExportFiles.TabIndex = 18
        Me.CheckBoxDeleteOldSELVEVELExportFiles.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 235)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(245, 15)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Alte SELVEVEL-Exportdateien automatisch löschen:"
        '
        'btnSelectOPExportBalancesFolder
        '
        Me.btnSelectOPExportBalancesFolder.CausesValidation = False
        Me.btnSelectOPExportBalancesFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectOPExportBalancesFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelectOPExportBalancesFolder.Image = CType(resources.GetObject("btnSelectOPExportBalancesFolder.Image"), System.Drawing.Image)
        Me.btnSelectOPExportBalancesFolder.Location = New System.Drawing.Point(761, 96)
        Me.btnSelectOPExportBalancesFolder.Name = "btnSelectOPExportBalancesFolder"
        Me.btnSelectOPExportBalancesFolder.Size = New System.Drawing.Size(42, 26)
        Me.btnSelectOPExportBalancesFolder.TabIndex = 9
        Me.btnSelectOPExportBalancesFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectOPExportBalancesFolder.UseVisualStyleBackColor = True
        '
        'txtOPExportBalancesFolder
        '
        Me.txtOPExportBalancesFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOPExportBalancesFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOPExportBalancesFolder.Location = New System.Drawing.Point(274, 99)
        Me.txtOPExportBalancesFolder.Multiline = True
        Me.txtOPExportBalancesFolder.Name = "txtOPExportBalancesFolder"
        Me.txtOPExportBalancesFolder.Size = New System.Drawing.Size(481, 20)
        Me.txtOPExportBalancesFolder.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(245, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Verzeichnis für Bereitst.  OP-Ausgleichsdaten:"
        '
        'ComboBoxFactoringyType
        '
        Me.ComboBoxFactoringyType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxFactoringyType.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxFactoringyType.FormattingEnabled = True
        Me.ComboBoxFactoringyType.Location = New System.Drawing.Point(274, 27)
        Me.ComboBoxFactoringyType.Name = "ComboBoxFactoringyType"
        Me.ComboBoxFactoringyType.Size = New System.Drawing.Size(157, 23)
        Me.ComboBoxFactoringyType.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(150, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Art des Factorings:"
        '
        'btnSelectFaxWordTemplate
        '
        Me.btnSelectFaxWordTemplate.CausesValidation = False
        Me.btnSelectFaxWordTemplate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectFaxWordTemplate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelectFaxWordTemplate.Image = CType(resources.GetObject("btnSelectFaxWordTemplate.Image"), System.Drawing.Image)
        Me.btnSelectFaxWordTemplate.Location = New System.Drawing.Point(761, 132)
        Me.btnSelectFaxWordTemplate.Name = "btnSelectFaxWordTemplate"
        Me.btnSelectFaxWordTemplate.Size = New System.Drawing.Size(42, 26)
        Me.btnSelectFaxWordTemplate.TabIndex = 12
        Me.btnSelectFaxWordTemplate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectFaxWordTemplate.UseVisualStyleBackColor = True
        '
        'txtSELVEVELFaxWordTemplateFileName
        '
        Me.txtSELVEVELFaxWordTemplateFileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSELVEVELFaxWordTemplateFileName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSELVEVELFaxWordTemplateFileName.Location = New System.Drawing.Point(274, 132)
        Me.txtSELVEVELFaxWordTemplateFileName.Name = "txtSELVEVELFaxWordTemplateFileName"
        Me.txtSELVEVELFaxWordTemplateFileName.Size = New System.Drawing.Size(481, 23)
        Me.txtSELVEVELFaxWordTemplateFileName.TabIndex = 11
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(56, 135)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(198, 15)
        Me.Label18.TabIndex = 10
        Me.Label18.Text = "Word-Vorlage für SELVEVEL-Meldungsfax:"
        '
        'btnSelectSELVEVELExportFolder
        '
        Me.btnSelectSELVEVELExportFolder.CausesValidation = False
        Me.btnSelectSELVEVELExportFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectSELVEVELExportFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelectSELVEVELExportFolder.Image = CType(resources.GetObject("btnSelectSELVEVELExportFolder.Image"), System.Drawing.Image)
        Me.btnSelectSELVEVELExportFolder.Location = New System.Drawing.Point(761, 60)
        Me.btnSelectSELVEVELExportFolder.Name = "btnSelectSELVEVELExportFolder"
        Me.btnSelectSELVEVELExportFolder.Size = New System.Drawing.Size(42, 26)
        Me.btnSelectSELVEVELExportFolder.TabIndex = 6
        Me.btnSelectSELVEVELExportFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectSELVEVELExportFolder.UseVisualStyleBackColor = True
        '
        'txtSELVEVELExportFolder
        '
        Me.txtSELVEVELExportFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSELVEVELExportFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSELVEVELExportFolder.Location = New System.Drawing.Point(274, 63)
        Me.txtSELVEVELExportFolder.Name = "txtSELVEVELExportFolder"
        Me.txtSELVEVELExportFolder.Size = New System.Drawing.Size(481, 23)
        Me.txtSELVEVELExportFolder.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(56, 66)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(198, 15)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Verzeichnis für Bereitstellung  Daten:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(99, 101)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(154, 15)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Finanzbuchhaltungssystem:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtBoxMandateNo)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtBoxMandateName)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.ComboBoxBookkeepingSystem)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 25)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(842, 139)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Allgemein"
        '
        'txtBoxMandateNo
        '
        Me.txtBoxMandateNo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBoxMandateNo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBoxMandateNo.Location = New System.Drawing.Point(274, 60)
        Me.txtBoxMandateNo.Name = "txtBoxMandateNo"
        Me.txtBoxMandateNo.Size = New System.Drawing.Size(65, 23)
        Me.txtBoxMandateNo.TabIndex = 3
        Me.txtBoxMandateNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(164, 63)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(89, 15)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Mandanten-Nr:"
        '
        'txtBoxMandateName
        '
        Me.txtBoxMandateName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBoxMandateName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBoxMandateName.Location = New System.Drawing.Point(274, 22)
        Me.txtBoxMandateName.Name = "txtBoxMandateName"
        Me.txtBoxMandateName.Size = New System.Drawing.Size(261, 23)
        Me.txtBoxMandateName.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(145, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(108, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Mandanten-Name:"
        '
        'ComboBoxBookkeepingSystem
        '
        Me.ComboBoxBookkeepingSystem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxBookkeepingSystem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxBookkeepingSystem.FormattingEnabled = True
        Me.ComboBoxBookkeepingSystem.Location = New System.Drawing.Point(274, 98)
        Me.ComboBoxBookkeepingSystem.Name = "ComboBoxBookkeepingSystem"
        Me.ComboBoxBookkeepingSystem.Size = New System.Drawing.Size(204, 23)
        Me.ComboBoxBookkeepingSystem.TabIndex = 5
        '
        'frmMandateSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(899, 628)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Name = "frmMandateSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmSettingsCommon"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSelectSELVEVELExportFolder As System.Windows.Forms.Button
    Friend WithEvents txtSELVEVELExportFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnSelectFaxWordTemplate As System.Windows.Forms.Button
    Friend WithEvents txtSELVEVELFaxWordTemplateFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxBookkeepingSystem As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxFactoringyType As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSelectOPExportBalancesFolder As System.Windows.Forms.Button
    Friend WithEvents txtOPExportBalancesFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDeleteOldSELVEVELExportFiles As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents checkBoxBookStornosAlwaysAsCreditItem As System.Windows.Forms.CheckBox
    Friend WithEvents txtBoxMandateNo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtBoxMandateName As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSELVEVELFactoringStartDate As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtLastExportOPPresentationListNo As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtMandateNamePresentationList As TextBox
    Friend WithEvents Label11 As Label
End Class
