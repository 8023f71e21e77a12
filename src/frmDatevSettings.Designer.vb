<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatevSettings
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
        Dim Label9 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatevSettings))
        Me.txtSELVEVELDebtorDefaultLimit = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkIgnoreForeignCurencies = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.chkExportOnlyDebtorsWithOP = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkUseDebtorsExport = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkFitFibuOPNr = New System.Windows.Forms.CheckBox()
        Me.txtScontoAccount = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtCurrentYear = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtDebtorsNoCircleEnd = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDebtorsNoCircleStart = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDatevBeraterNo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnSelectDatevExportFolder = New System.Windows.Forms.Button()
        Me.btnSelecDatevProgFolder = New System.Windows.Forms.Button()
        Me.txtDatevExportFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDatevProgFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkAutoAcceptDebtorChanges = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkSetDeleteFlagIfDebtorDoesNotExist = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.chkUseBookkeepingSystemLimit = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkSetDueToDate = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ComboBoxDebtorNoCutDirection = New System.Windows.Forms.ComboBox()
        Me.chkUseDatevFields = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ComboBoxDatevFieldUseMode = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ComboBoxDatevFieldName = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ComboBoxDatevFieldOperator = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtDatevFieldValue = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBoxDatevFields = New System.Windows.Forms.GroupBox()
        Me.LabelFYLine = New System.Windows.Forms.Label()
        Me.txtFYBeginDay = New System.Windows.Forms.TextBox()
        Me.ComboBoxFYBeginMonth = New System.Windows.Forms.ComboBox()
        Me.LabelFYBeginDayMonth = New System.Windows.Forms.Label()
        Label9 = New System.Windows.Forms.Label()
        Me.GroupBoxDatevFields.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label9
        '
        Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label9.Location = New System.Drawing.Point(80, 418)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(234, 42)
        Label9.TabIndex = 28
        Label9.Text = "Änderungen an Debitoren aus Datev automatisch auf bearbeitet setzen:"
        Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSELVEVELDebtorDefaultLimit
        '
        Me.txtSELVEVELDebtorDefaultLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSELVEVELDebtorDefaultLimit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSELVEVELDebtorDefaultLimit.Location = New System.Drawing.Point(331, 183)
        Me.txtSELVEVELDebtorDefaultLimit.Name = "txtSELVEVELDebtorDefaultLimit"
        Me.txtSELVEVELDebtorDefaultLimit.Size = New System.Drawing.Size(87, 23)
        Me.txtSELVEVELDebtorDefaultLimit.TabIndex = 13
        Me.txtSELVEVELDebtorDefaultLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(131, 182)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(183, 15)
        Me.Label19.TabIndex = 12
        Me.Label19.Text = "Standardlimit für neue Debitoren:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(125, 555)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(189, 15)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "Nur in Basiswährung Euro buchen:"
        '
        'chkIgnoreForeignCurencies
        '
        Me.chkIgnoreForeignCurencies.AutoSize = True
        Me.chkIgnoreForeignCurencies.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkIgnoreForeignCurencies.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIgnoreForeignCurencies.Location = New System.Drawing.Point(331, 556)
        Me.chkIgnoreForeignCurencies.Name = "chkIgnoreForeignCurencies"
        Me.chkIgnoreForeignCurencies.Size = New System.Drawing.Size(12, 11)
        Me.chkIgnoreForeignCurencies.TabIndex = 37
        Me.chkIgnoreForeignCurencies.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(89, 529)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(225, 15)
        Me.Label16.TabIndex = 34
        Me.Label16.Text = "Nur Debitoren mit OP an SELVEVEL übergeben:"
        '
        'chkExportOnlyDebtorsWithOP
        '
        Me.chkExportOnlyDebtorsWithOP.AutoSize = True
        Me.chkExportOnlyDebtorsWithOP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkExportOnlyDebtorsWithOP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExportOnlyDebtorsWithOP.Location = New System.Drawing.Point(331, 530)
        Me.chkExportOnlyDebtorsWithOP.Name = "chkExportOnlyDebtorsWithOP"
        Me.chkExportOnlyDebtorsWithOP.Size = New System.Drawing.Size(12, 11)
        Me.chkExportOnlyDebtorsWithOP.TabIndex = 35
        Me.chkExportOnlyDebtorsWithOP.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(98, 337)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(216, 15)
        Me.Label12.TabIndex = 24
        Me.Label12.Text = "Debitoren aus Datev an SELVEVEL übergeben:"
        '
        'chkUseDebtorsExport
        '
        Me.chkUseDebtorsExport.AutoSize = True
        Me.chkUseDebtorsExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkUseDebtorsExport.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseDebtorsExport.Location = New System.Drawing.Point(331, 339)
        Me.chkUseDebtorsExport.Name = "chkUseDebtorsExport"
        Me.chkUseDebtorsExport.Size = New System.Drawing.Size(12, 11)
        Me.chkUseDebtorsExport.TabIndex = 25
        Me.chkUseDebtorsExport.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(104, 305)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(210, 15)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "unzul. Zeichen aus Datev-OP-Nr. entf.:"
        '
        'chkFitFibuOPNr
        '
        Me.chkFitFibuOPNr.AutoSize = True
        Me.chkFitFibuOPNr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFitFibuOPNr.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFitFibuOPNr.Location = New System.Drawing.Point(331, 307)
        Me.chkFitFibuOPNr.Name = "chkFitFibuOPNr"
        Me.chkFitFibuOPNr.Size = New System.Drawing.Size(12, 11)
        Me.chkFitFibuOPNr.TabIndex = 23
        Me.chkFitFibuOPNr.UseVisualStyleBackColor = True
        '
        'txtScontoAccount
        '
        Me.txtScontoAccount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtScontoAccount.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtScontoAccount.Location = New System.Drawing.Point(331, 218)
        Me.txtScontoAccount.Name = "txtScontoAccount"
        Me.txtScontoAccount.Size = New System.Drawing.Size(86, 23)
        Me.txtScontoAccount.TabIndex = 15
        Me.txtScontoAccount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(241, 219)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(73, 15)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Skonto-Kto.:"
        '
        'txtCurrentYear
        '
        Me.txtCurrentYear.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentYear.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentYear.Location = New System.Drawing.Point(331, 256)
        Me.txtCurrentYear.Name = "txtCurrentYear"
        Me.txtCurrentYear.Size = New System.Drawing.Size(53, 23)
        Me.txtCurrentYear.TabIndex = 17
        Me.txtCurrentYear.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(120, 259)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(194, 15)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Offene Posten bereitstellen für Jahr:"
        '
        'txtDebtorsNoCircleEnd
        '
        Me.txtDebtorsNoCircleEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDebtorsNoCircleEnd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDebtorsNoCircleEnd.Location = New System.Drawing.Point(566, 144)
        Me.txtDebtorsNoCircleEnd.Name = "txtDebtorsNoCircleEnd"
        Me.txtDebtorsNoCircleEnd.Size = New System.Drawing.Size(87, 23)
        Me.txtDebtorsNoCircleEnd.TabIndex = 11
        Me.txtDebtorsNoCircleEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(435, 148)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(106, 15)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Debitoren-Kto. bis:"
        '
        'txtDebtorsNoCircleStart
        '
        Me.txtDebtorsNoCircleStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDebtorsNoCircleStart.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDebtorsNoCircleStart.Location = New System.Drawing.Point(331, 144)
        Me.txtDebtorsNoCircleStart.Name = "txtDebtorsNoCircleStart"
        Me.txtDebtorsNoCircleStart.Size = New System.Drawing.Size(86, 23)
        Me.txtDebtorsNoCircleStart.TabIndex = 9
        Me.txtDebtorsNoCircleStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(203, 147)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(111, 15)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Debitoren-Kto. von:"
        '
        'txtDatevBeraterNo
        '
        Me.txtDatevBeraterNo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDatevBeraterNo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatevBeraterNo.Location = New System.Drawing.Point(331, 107)
        Me.txtDatevBeraterNo.Name = "txtDatevBeraterNo"
        Me.txtDatevBeraterNo.Size = New System.Drawing.Size(86, 23)
        Me.txtDatevBeraterNo.TabIndex = 7
        Me.txtDatevBeraterNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(211, 109)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(103, 15)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Datev-Berater-Nr.:"
        '
        'btnSelectDatevExportFolder
        '
        Me.btnSelectDatevExportFolder.CausesValidation = False
        Me.btnSelectDatevExportFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectDatevExportFolder.Image = CType(resources.GetObject("btnSelectDatevExportFolder.Image"), System.Drawing.Image)
        Me.btnSelectDatevExportFolder.Location = New System.Drawing.Point(918, 67)
        Me.btnSelectDatevExportFolder.Name = "btnSelectDatevExportFolder"
        Me.btnSelectDatevExportFolder.Size = New System.Drawing.Size(56, 30)
        Me.btnSelectDatevExportFolder.TabIndex = 5
        Me.btnSelectDatevExportFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectDatevExportFolder.UseVisualStyleBackColor = True
        '
        'btnSelecDatevProgFolder
        '
        Me.btnSelecDatevProgFolder.CausesValidation = False
        Me.btnSelecDatevProgFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelecDatevProgFolder.Image = CType(resources.GetObject("btnSelecDatevProgFolder.Image"), System.Drawing.Image)
        Me.btnSelecDatevProgFolder.Location = New System.Drawing.Point(918, 25)
        Me.btnSelecDatevProgFolder.Name = "btnSelecDatevProgFolder"
        Me.btnSelecDatevProgFolder.Size = New System.Drawing.Size(56, 30)
        Me.btnSelecDatevProgFolder.TabIndex = 2
        Me.btnSelecDatevProgFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelecDatevProgFolder.UseVisualStyleBackColor = True
        '
        'txtDatevExportFolder
        '
        Me.txtDatevExportFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDatevExportFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatevExportFolder.Location = New System.Drawing.Point(331, 70)
        Me.txtDatevExportFolder.Name = "txtDatevExportFolder"
        Me.txtDatevExportFolder.Size = New System.Drawing.Size(560, 23)
        Me.txtDatevExportFolder.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(178, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Datev-Exportverzeichnis:"
        '
        'txtDatevProgFolder
        '
        Me.txtDatevProgFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDatevProgFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatevProgFolder.Location = New System.Drawing.Point(331, 27)
        Me.txtDatevProgFolder.Name = "txtDatevProgFolder"
        Me.txtDatevProgFolder.Size = New System.Drawing.Size(560, 23)
        Me.txtDatevProgFolder.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(154, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Datev-Programmverzeichnis:"
        '
        'chkAutoAcceptDebtorChanges
        '
        Me.chkAutoAcceptDebtorChanges.AutoSize = True
        Me.chkAutoAcceptDebtorChanges.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAutoAcceptDebtorChanges.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoAcceptDebtorChanges.Location = New System.Drawing.Point(331, 433)
        Me.chkAutoAcceptDebtorChanges.Name = "chkAutoAcceptDebtorChanges"
        Me.chkAutoAcceptDebtorChanges.Size = New System.Drawing.Size(12, 11)
        Me.chkAutoAcceptDebtorChanges.TabIndex = 29
        Me.chkAutoAcceptDebtorChanges.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(98, 370)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(216, 38)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Löschmeldung für nicht mehr vorhandene Datev-Debitoren an SELVEVEL:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSetDeleteFlagIfDebtorDoesNotExist
        '
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.AutoSize = True
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Location = New System.Drawing.Point(331, 384)
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Name = "chkSetDeleteFlagIfDebtorDoesNotExist"
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Size = New System.Drawing.Size(12, 11)
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.TabIndex = 27
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(152, 499)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(162, 15)
        Me.Label14.TabIndex = 32
        Me.Label14.Text = "Limit aus Datev übernehmen:"
        '
        'chkUseBookkeepingSystemLimit
        '
        Me.chkUseBookkeepingSystemLimit.AutoSize = True
        Me.chkUseBookkeepingSystemLimit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkUseBookkeepingSystemLimit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseBookkeepingSystemLimit.Location = New System.Drawing.Point(331, 499)
        Me.chkUseBookkeepingSystemLimit.Name = "chkUseBookkeepingSystemLimit"
        Me.chkUseBookkeepingSystemLimit.Size = New System.Drawing.Size(12, 11)
        Me.chkUseBookkeepingSystemLimit.TabIndex = 33
        Me.chkUseBookkeepingSystemLimit.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(50, 469)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(264, 15)
        Me.Label15.TabIndex = 30
        Me.Label15.Text = "Zahlungsziel für Rechnungen an SELVEVEL übergeben:"
        '
        'chkSetDueToDate
        '
        Me.chkSetDueToDate.AutoSize = True
        Me.chkSetDueToDate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSetDueToDate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetDueToDate.Location = New System.Drawing.Point(331, 469)
        Me.chkSetDueToDate.Name = "chkSetDueToDate"
        Me.chkSetDueToDate.Size = New System.Drawing.Size(12, 11)
        Me.chkSetDueToDate.TabIndex = 31
        Me.chkSetDueToDate.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(161, 587)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(153, 15)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Debitoren-Nr. abschneiden:"
        '
        'ComboBoxDebtorNoCutDirection
        '
        Me.ComboBoxDebtorNoCutDirection.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxDebtorNoCutDirection.FormattingEnabled = True
        Me.ComboBoxDebtorNoCutDirection.Location = New System.Drawing.Point(329, 584)
        Me.ComboBoxDebtorNoCutDirection.Name = "ComboBoxDebtorNoCutDirection"
        Me.ComboBoxDebtorNoCutDirection.Size = New System.Drawing.Size(109, 23)
        Me.ComboBoxDebtorNoCutDirection.TabIndex = 39
        '
        'chkUseDatevFields
        '
        Me.chkUseDatevFields.AutoSize = True
        Me.chkUseDatevFields.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkUseDatevFields.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseDatevFields.Location = New System.Drawing.Point(331, 634)
        Me.chkUseDatevFields.Name = "chkUseDatevFields"
        Me.chkUseDatevFields.Size = New System.Drawing.Size(12, 11)
        Me.chkUseDatevFields.TabIndex = 41
        Me.chkUseDatevFields.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(52, 632)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(262, 15)
        Me.Label13.TabIndex = 40
        Me.Label13.Text = "Debitoren über Datev-Felder ein- / ausschließen:"
        '
        'ComboBoxDatevFieldUseMode
        '
        Me.ComboBoxDatevFieldUseMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxDatevFieldUseMode.FormattingEnabled = True
        Me.ComboBoxDatevFieldUseMode.Location = New System.Drawing.Point(156, 18)
        Me.ComboBoxDatevFieldUseMode.Name = "ComboBoxDatevFieldUseMode"
        Me.ComboBoxDatevFieldUseMode.Size = New System.Drawing.Size(208, 23)
        Me.ComboBoxDatevFieldUseMode.TabIndex = 1
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(74, 21)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(60, 15)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "Verfahren:"
        '
        'ComboBoxDatevFieldName
        '
        Me.ComboBoxDatevFieldName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxDatevFieldName.FormattingEnabled = True
        Me.ComboBoxDatevFieldName.Location = New System.Drawing.Point(156, 51)
        Me.ComboBoxDatevFieldName.Name = "ComboBoxDatevFieldName"
        Me.ComboBoxDatevFieldName.Size = New System.Drawing.Size(208, 23)
        Me.ComboBoxDatevFieldName.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(10, 54)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(124, 15)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Datev-Debitoren-Feld:"
        '
        'ComboBoxDatevFieldOperator
        '
        Me.ComboBoxDatevFieldOperator.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxDatevFieldOperator.FormattingEnabled = True
        Me.ComboBoxDatevFieldOperator.Location = New System.Drawing.Point(156, 85)
        Me.ComboBoxDatevFieldOperator.Name = "ComboBoxDatevFieldOperator"
        Me.ComboBoxDatevFieldOperator.Size = New System.Drawing.Size(208, 23)
        Me.ComboBoxDatevFieldOperator.TabIndex = 5
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(66, 89)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(68, 15)
        Me.Label21.TabIndex = 4
        Me.Label21.Text = "Bedingung:"
        '
        'txtDatevFieldValue
        '
        Me.txtDatevFieldValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDatevFieldValue.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatevFieldValue.Location = New System.Drawing.Point(156, 118)
        Me.txtDatevFieldValue.Name = "txtDatevFieldValue"
        Me.txtDatevFieldValue.Size = New System.Drawing.Size(208, 23)
        Me.txtDatevFieldValue.TabIndex = 7
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(99, 120)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(35, 15)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Wert:"
        '
        'GroupBoxDatevFields
        '
        Me.GroupBoxDatevFields.Controls.Add(Me.txtDatevFieldValue)
        Me.GroupBoxDatevFields.Controls.Add(Me.Label22)
        Me.GroupBoxDatevFields.Controls.Add(Me.ComboBoxDatevFieldOperator)
        Me.GroupBoxDatevFields.Controls.Add(Me.Label17)
        Me.GroupBoxDatevFields.Controls.Add(Me.Label21)
        Me.GroupBoxDatevFields.Controls.Add(Me.ComboBoxDatevFieldUseMode)
        Me.GroupBoxDatevFields.Controls.Add(Me.ComboBoxDatevFieldName)
        Me.GroupBoxDatevFields.Controls.Add(Me.Label20)
        Me.GroupBoxDatevFields.Location = New System.Drawing.Point(363, 625)
        Me.GroupBoxDatevFields.Name = "GroupBoxDatevFields"
        Me.GroupBoxDatevFields.Size = New System.Drawing.Size(454, 149)
        Me.GroupBoxDatevFields.TabIndex = 42
        Me.GroupBoxDatevFields.TabStop = False
        '
        'LabelFYLine
        '
        Me.LabelFYLine.AutoSize = True
        Me.LabelFYLine.Location = New System.Drawing.Point(677, 261)
        Me.LabelFYLine.Name = "LabelFYLine"
        Me.LabelFYLine.Size = New System.Drawing.Size(12, 15)
        Me.LabelFYLine.TabIndex = 20
        Me.LabelFYLine.Text = "-"
        '
        'txtFYBeginDay
        '
        Me.txtFYBeginDay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFYBeginDay.Location = New System.Drawing.Point(641, 257)
        Me.txtFYBeginDay.Name = "txtFYBeginDay"
        Me.txtFYBeginDay.Size = New System.Drawing.Size(32, 23)
        Me.txtFYBeginDay.TabIndex = 19
        Me.txtFYBeginDay.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ComboBoxFYBeginMonth
        '
        Me.ComboBoxFYBeginMonth.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxFYBeginMonth.FormattingEnabled = True
        Me.ComboBoxFYBeginMonth.Location = New System.Drawing.Point(695, 257)
        Me.ComboBoxFYBeginMonth.Name = "ComboBoxFYBeginMonth"
        Me.ComboBoxFYBeginMonth.Size = New System.Drawing.Size(66, 23)
        Me.ComboBoxFYBeginMonth.TabIndex = 21
        '
        'LabelFYBeginDayMonth
        '
        Me.LabelFYBeginDayMonth.AutoSize = True
        Me.LabelFYBeginDayMonth.Location = New System.Drawing.Point(418, 260)
        Me.LabelFYBeginDayMonth.Name = "LabelFYBeginDayMonth"
        Me.LabelFYBeginDayMonth.Size = New System.Drawing.Size(197, 15)
        Me.LabelFYBeginDayMonth.TabIndex = 18
        Me.LabelFYBeginDayMonth.Text = "Beginn Wirtschaftsjahr Tag - Monat:"
        '
        'frmDatevSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(1184, 789)
        Me.Controls.Add(Me.LabelFYLine)
        Me.Controls.Add(Me.txtFYBeginDay)
        Me.Controls.Add(Me.ComboBoxFYBeginMonth)
        Me.Controls.Add(Me.LabelFYBeginDayMonth)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.GroupBoxDatevFields)
        Me.Controls.Add(Me.ComboBoxDebtorNoCutDirection)
        Me.Controls.Add(Me.chkUseDatevFields)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.chkSetDueToDate)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.chkUseBookkeepingSystemLimit)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkSetDeleteFlagIfDebtorDoesNotExist)
        Me.Controls.Add(Me.chkAutoAcceptDebtorChanges)
        Me.Controls.Add(Label9)
        Me.Controls.Add(Me.txtSELVEVELDebtorDefaultLimit)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.chkIgnoreForeignCurencies)
        Me.Controls.Add(Me.chkExportOnlyDebtorsWithOP)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.chkUseDebtorsExport)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.chkFitFibuOPNr)
        Me.Controls.Add(Me.txtScontoAccount)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtCurrentYear)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtDebtorsNoCircleEnd)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtDebtorsNoCircleStart)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDatevBeraterNo)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnSelectDatevExportFolder)
        Me.Controls.Add(Me.btnSelecDatevProgFolder)
        Me.Controls.Add(Me.txtDatevExportFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDatevProgFolder)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmDatevSettings"
        Me.Text = "140"
        Me.GroupBoxDatevFields.ResumeLayout(False)
        Me.GroupBoxDatevFields.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtSELVEVELDebtorDefaultLimit As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents chkIgnoreForeignCurencies As CheckBox
    Friend WithEvents Label16 As Label
    Friend WithEvents chkExportOnlyDebtorsWithOP As CheckBox
    Friend WithEvents Label12 As Label
    Friend WithEvents chkUseDebtorsExport As CheckBox
    Friend WithEvents Label11 As Label
    Friend WithEvents chkFitFibuOPNr As CheckBox
    Friend WithEvents txtScontoAccount As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtCurrentYear As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtDebtorsNoCircleEnd As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtDebtorsNoCircleStart As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtDatevBeraterNo As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents btnSelectDatevExportFolder As Button
    Friend WithEvents btnSelecDatevProgFolder As Button
    Friend WithEvents txtDatevExportFolder As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtDatevProgFolder As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents chkAutoAcceptDebtorChanges As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents chkSetDeleteFlagIfDebtorDoesNotExist As CheckBox
    Friend WithEvents Label14 As Label
    Friend WithEvents chkUseBookkeepingSystemLimit As CheckBox
    Friend WithEvents Label15 As Label
    Friend WithEvents chkSetDueToDate As CheckBox
    Friend WithEvents Label18 As Label
    Friend WithEvents ComboBoxDebtorNoCutDirection As ComboBox
    Friend WithEvents chkUseDatevFields As CheckBox
    Friend WithEvents Label13 As Label
    Friend WithEvents ComboBoxDatevFieldUseMode As ComboBox
    Friend WithEvents Label17 As Label
    Friend WithEvents ComboBoxDatevFieldName As ComboBox
    Friend WithEvents Label20 As Label
    Friend WithEvents ComboBoxDatevFieldOperator As ComboBox
    Friend WithEvents Label21 As Label
    Friend WithEvents txtDatevFieldValue As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents GroupBoxDatevFields As GroupBox
    Friend WithEvents LabelFYLine As Label
    Friend WithEvents txtFYBeginDay As TextBox
    Friend WithEvents ComboBoxFYBeginMonth As ComboBox
    Friend WithEvents LabelFYBeginDayMonth As Label
End Class
