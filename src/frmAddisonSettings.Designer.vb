Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAddisonSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim Label9 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddisonSettings))
        Me.txtSELVEVELDebtorDefaultLimit = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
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
        Me.txtAddisonImportFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSelectAddisonImportFolder = New System.Windows.Forms.Button()
        Me.txtExcludeAccountSortierschluessel = New System.Windows.Forms.TextBox()
        Me.chkAutoAcceptDebtorChanges = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.chkUseBookkeepingSystemLimit = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkSetDeleteFlagIfDebtorDoesNotExist = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkSetDueToDate = New System.Windows.Forms.CheckBox()
        Me.ComboBoxDebtorNoCutDirection = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Label9 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label9
        '
        Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label9.Location = New System.Drawing.Point(56, 288)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(234, 42)
        Label9.TabIndex = 19
        Label9.Text = "Änderungen an Debitoren aus Addison automatisch auf bearbeitet setzen:"
        Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSELVEVELDebtorDefaultLimit
        '
        Me.txtSELVEVELDebtorDefaultLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSELVEVELDebtorDefaultLimit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSELVEVELDebtorDefaultLimit.Location = New System.Drawing.Point(323, 92)
        Me.txtSELVEVELDebtorDefaultLimit.Name = "txtSELVEVELDebtorDefaultLimit"
        Me.txtSELVEVELDebtorDefaultLimit.Size = New System.Drawing.Size(87, 23)
        Me.txtSELVEVELDebtorDefaultLimit.TabIndex = 8
        Me.txtSELVEVELDebtorDefaultLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(36, 96)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(254, 15)
        Me.Label19.TabIndex = 7
        Me.Label19.Text = "Standardlimit für neue Debitoren:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(6, 425)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(285, 21)
        Me.Label17.TabIndex = 27
        Me.Label17.Text = "Kontenauschluß, wenn Sortierschlüssel =:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(36, 470)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(254, 15)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "Nur in Basiswährung Euro buchen:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkIgnoreForeignCurencies
        '
        Me.chkIgnoreForeignCurencies.AutoSize = True
        Me.chkIgnoreForeignCurencies.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkIgnoreForeignCurencies.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIgnoreForeignCurencies.Location = New System.Drawing.Point(323, 470)
        Me.chkIgnoreForeignCurencies.Name = "chkIgnoreForeignCurencies"
        Me.chkIgnoreForeignCurencies.Size = New System.Drawing.Size(12, 11)
        Me.chkIgnoreForeignCurencies.TabIndex = 30
        Me.chkIgnoreForeignCurencies.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(36, 396)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(254, 15)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "Nur Debitoren mit OP an SELVEVEL übergeben:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkExportOnlyDebtorsWithOP
        '
        Me.chkExportOnlyDebtorsWithOP.AutoSize = True
        Me.chkExportOnlyDebtorsWithOP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkExportOnlyDebtorsWithOP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExportOnlyDebtorsWithOP.Location = New System.Drawing.Point(323, 396)
        Me.chkExportOnlyDebtorsWithOP.Name = "chkExportOnlyDebtorsWithOP"
        Me.chkExportOnlyDebtorsWithOP.Size = New System.Drawing.Size(12, 11)
        Me.chkExportOnlyDebtorsWithOP.TabIndex = 26
        Me.chkExportOnlyDebtorsWithOP.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(36, 223)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(254, 15)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "Debitoren aus Addison an SELVEVEL übergeben:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkUseDebtorsExport
        '
        Me.chkUseDebtorsExport.AutoSize = True
        Me.chkUseDebtorsExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkUseDebtorsExport.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseDebtorsExport.Location = New System.Drawing.Point(323, 223)
        Me.chkUseDebtorsExport.Name = "chkUseDebtorsExport"
        Me.chkUseDebtorsExport.Size = New System.Drawing.Size(12, 11)
        Me.chkUseDebtorsExport.TabIndex = 16
        Me.chkUseDebtorsExport.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(36, 198)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(254, 15)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "unzul.Zeichen aus Addison-OP-Nr. entf.:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkFitFibuOPNr
        '
        Me.chkFitFibuOPNr.AutoSize = True
        Me.chkFitFibuOPNr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFitFibuOPNr.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFitFibuOPNr.Location = New System.Drawing.Point(323, 197)
        Me.chkFitFibuOPNr.Name = "chkFitFibuOPNr"
        Me.chkFitFibuOPNr.Size = New System.Drawing.Size(12, 11)
        Me.chkFitFibuOPNr.TabIndex = 14
        Me.chkFitFibuOPNr.UseVisualStyleBackColor = True
        '
        'txtScontoAccount
        '
        Me.txtScontoAccount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtScontoAccount.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtScontoAccount.Location = New System.Drawing.Point(323, 125)
        Me.txtScontoAccount.Name = "txtScontoAccount"
        Me.txtScontoAccount.Size = New System.Drawing.Size(86, 23)
        Me.txtScontoAccount.TabIndex = 10
        Me.txtScontoAccount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(36, 128)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(254, 15)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "Skonto-Kto.:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCurrentYear
        '
        Me.txtCurrentYear.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCurrentYear.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentYear.Location = New System.Drawing.Point(323, 158)
        Me.txtCurrentYear.Name = "txtCurrentYear"
        Me.txtCurrentYear.Size = New System.Drawing.Size(53, 23)
        Me.txtCurrentYear.TabIndex = 12
        Me.txtCurrentYear.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(36, 162)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(254, 15)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Offene Posten bereitstellen für Jahr:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDebtorsNoCircleEnd
        '
        Me.txtDebtorsNoCircleEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDebtorsNoCircleEnd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDebtorsNoCircleEnd.Location = New System.Drawing.Point(565, 59)
        Me.txtDebtorsNoCircleEnd.Name = "txtDebtorsNoCircleEnd"
        Me.txtDebtorsNoCircleEnd.Size = New System.Drawing.Size(87, 23)
        Me.txtDebtorsNoCircleEnd.TabIndex = 6
        Me.txtDebtorsNoCircleEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(433, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(106, 15)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Debitoren-Kto. bis:"
        '
        'txtDebtorsNoCircleStart
        '
        Me.txtDebtorsNoCircleStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDebtorsNoCircleStart.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDebtorsNoCircleStart.Location = New System.Drawing.Point(323, 59)
        Me.txtDebtorsNoCircleStart.Name = "txtDebtorsNoCircleStart"
        Me.txtDebtorsNoCircleStart.Size = New System.Drawing.Size(86, 23)
        Me.txtDebtorsNoCircleStart.TabIndex = 4
        Me.txtDebtorsNoCircleStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(36, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(254, 15)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Debitoren-Kto. von:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddisonImportFolder
        '
        Me.txtAddisonImportFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAddisonImportFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAddisonImportFolder.Location = New System.Drawing.Point(323, 27)
        Me.txtAddisonImportFolder.Name = "txtAddisonImportFolder"
        Me.txtAddisonImportFolder.Size = New System.Drawing.Size(560, 23)
        Me.txtAddisonImportFolder.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(36, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(254, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Addison-Importverzeichniss:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSelectAddisonImportFolder
        '
        Me.btnSelectAddisonImportFolder.CausesValidation = False
        Me.btnSelectAddisonImportFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectAddisonImportFolder.Image = CType(resources.GetObject("btnSelectAddisonImportFolder.Image"), System.Drawing.Image)
        Me.btnSelectAddisonImportFolder.Location = New System.Drawing.Point(891, 23)
        Me.btnSelectAddisonImportFolder.Name = "btnSelectAddisonImportFolder"
        Me.btnSelectAddisonImportFolder.Size = New System.Drawing.Size(57, 30)
        Me.btnSelectAddisonImportFolder.TabIndex = 2
        Me.btnSelectAddisonImportFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectAddisonImportFolder.UseVisualStyleBackColor = True
        '
        'txtExcludeAccountSortierschluessel
        '
        Me.txtExcludeAccountSortierschluessel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExcludeAccountSortierschluessel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExcludeAccountSortierschluessel.Location = New System.Drawing.Point(323, 424)
        Me.txtExcludeAccountSortierschluessel.Name = "txtExcludeAccountSortierschluessel"
        Me.txtExcludeAccountSortierschluessel.Size = New System.Drawing.Size(53, 23)
        Me.txtExcludeAccountSortierschluessel.TabIndex = 28
        Me.txtExcludeAccountSortierschluessel.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkAutoAcceptDebtorChanges
        '
        Me.chkAutoAcceptDebtorChanges.AutoSize = True
        Me.chkAutoAcceptDebtorChanges.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAutoAcceptDebtorChanges.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoAcceptDebtorChanges.Location = New System.Drawing.Point(323, 298)
        Me.chkAutoAcceptDebtorChanges.Name = "chkAutoAcceptDebtorChanges"
        Me.chkAutoAcceptDebtorChanges.Size = New System.Drawing.Size(12, 11)
        Me.chkAutoAcceptDebtorChanges.TabIndex = 20
        Me.chkAutoAcceptDebtorChanges.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(115, 365)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(176, 15)
        Me.Label14.TabIndex = 23
        Me.Label14.Text = "Limit aus Addison übernehmen:"
        '
        'chkUseBookkeepingSystemLimit
        '
        Me.chkUseBookkeepingSystemLimit.AutoSize = True
        Me.chkUseBookkeepingSystemLimit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkUseBookkeepingSystemLimit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseBookkeepingSystemLimit.Location = New System.Drawing.Point(323, 366)
        Me.chkUseBookkeepingSystemLimit.Name = "chkUseBookkeepingSystemLimit"
        Me.chkUseBookkeepingSystemLimit.Size = New System.Drawing.Size(12, 11)
        Me.chkUseBookkeepingSystemLimit.TabIndex = 24
        Me.chkUseBookkeepingSystemLimit.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(59, 247)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(231, 38)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Löschmeldung für nicht mehr vorhandene Addison-Debitoren an SELVEVEL:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSetDeleteFlagIfDebtorDoesNotExist
        '
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.AutoSize = True
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Location = New System.Drawing.Point(322, 260)
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Name = "chkSetDeleteFlagIfDebtorDoesNotExist"
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.Size = New System.Drawing.Size(12, 11)
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.TabIndex = 18
        Me.chkSetDeleteFlagIfDebtorDoesNotExist.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(27, 334)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(264, 15)
        Me.Label15.TabIndex = 21
        Me.Label15.Text = "Zahlungsziel für Rechnungen an SELVEVEL übergeben:"
        '
        'chkSetDueToDate
        '
        Me.chkSetDueToDate.AutoSize = True
        Me.chkSetDueToDate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSetDueToDate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetDueToDate.Location = New System.Drawing.Point(323, 335)
        Me.chkSetDueToDate.Name = "chkSetDueToDate"
        Me.chkSetDueToDate.Size = New System.Drawing.Size(12, 11)
        Me.chkSetDueToDate.TabIndex = 22
        Me.chkSetDueToDate.UseVisualStyleBackColor = True
        '
        'ComboBoxDebtorNoCutDirection
        '
        Me.ComboBoxDebtorNoCutDirection.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBoxDebtorNoCutDirection.FormattingEnabled = True
        Me.ComboBoxDebtorNoCutDirection.Location = New System.Drawing.Point(323, 498)
        Me.ComboBoxDebtorNoCutDirection.Name = "ComboBoxDebtorNoCutDirection"
        Me.ComboBoxDebtorNoCutDirection.Size = New System.Drawing.Size(109, 23)
        Me.ComboBoxDebtorNoCutDirection.TabIndex = 41
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(138, 501)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(153, 15)
        Me.Label18.TabIndex = 40
        Me.Label18.Text = "Debitoren-Nr. abschneiden:"
        '
        'frmAddisonSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(1402, 684)
        Me.Controls.Add(Me.ComboBoxDebtorNoCutDirection)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.chkSetDueToDate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkSetDeleteFlagIfDebtorDoesNotExist)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.chkUseBookkeepingSystemLimit)
        Me.Controls.Add(Me.chkAutoAcceptDebtorChanges)
        Me.Controls.Add(Label9)
        Me.Controls.Add(Me.txtExcludeAccountSortierschluessel)
        Me.Controls.Add(Me.btnSelectAddisonImportFolder)
        Me.Controls.Add(Me.txtSELVEVELDebtorDefaultLimit)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.chkIgnoreForeignCurencies)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.chkExportOnlyDebtorsWithOP)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.chkUseDebtorsExport)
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
        Me.Controls.Add(Me.txtAddisonImportFolder)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmAddisonSettings"
        Me.Text = "frmSettingsAddison"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtSELVEVELDebtorDefaultLimit As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label17 As Label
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
    Friend WithEvents txtAddisonImportFolder As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnSelectAddisonImportFolder As Button
    Friend WithEvents txtExcludeAccountSortierschluessel As TextBox
    Friend WithEvents chkAutoAcceptDebtorChanges As CheckBox
    Friend WithEvents Label14 As Label
    Friend WithEvents chkUseBookkeepingSystemLimit As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents chkSetDeleteFlagIfDebtorDoesNotExist As CheckBox
    Friend WithEvents Label15 As Label
    Friend WithEvents chkSetDueToDate As CheckBox
    Friend WithEvents ComboBoxDebtorNoCutDirection As ComboBox
    Friend WithEvents Label18 As Label
End Class
