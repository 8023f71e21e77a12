<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInfo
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
        Me.GroupBoxImportINfo = New System.Windows.Forms.GroupBox()
        Me.txtImportedDebtorCount = New System.Windows.Forms.TextBox()
        Me.lblImportedDebtorCount = New System.Windows.Forms.Label()
        Me.txtImportStatus = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtImportedOPCount = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLastImportDate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBoxOPInfo = New System.Windows.Forms.GroupBox()
        Me.txtLastExportOPStatus = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtLastExportOpFileName = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtLastExportOPDate = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBoxDebtorInfo = New System.Windows.Forms.GroupBox()
        Me.txtLastExportDebtorStatus = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtLastExportDebtorFileName = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtLastExportDebtorDate = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBoxOPExportBalance = New System.Windows.Forms.GroupBox()
        Me.txtLastOPExportBalanceStatus = New System.Windows.Forms.TextBox()
        Me.txtLastOPExportBalanceFileName = New System.Windows.Forms.TextBox()
        Me.txtLastOPExportBalanceDate = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBoxImportINfo.SuspendLayout()
        Me.GroupBoxOPInfo.SuspendLayout()
        Me.GroupBoxDebtorInfo.SuspendLayout()
        Me.GroupBoxOPExportBalance.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxImportINfo
        '
        Me.GroupBoxImportINfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxImportINfo.Controls.Add(Me.txtImportedDebtorCount)
        Me.GroupBoxImportINfo.Controls.Add(Me.lblImportedDebtorCount)
        Me.GroupBoxImportINfo.Controls.Add(Me.txtImportStatus)
        Me.GroupBoxImportINfo.Controls.Add(Me.Label4)
        Me.GroupBoxImportINfo.Controls.Add(Me.txtImportedOPCount)
        Me.GroupBoxImportINfo.Controls.Add(Me.Label2)
        Me.GroupBoxImportINfo.Controls.Add(Me.txtLastImportDate)
        Me.GroupBoxImportINfo.Controls.Add(Me.Label1)
        Me.GroupBoxImportINfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBoxImportINfo.Location = New System.Drawing.Point(14, 14)
        Me.GroupBoxImportINfo.Name = "GroupBoxImportINfo"
        Me.GroupBoxImportINfo.Size = New System.Drawing.Size(1157, 171)
        Me.GroupBoxImportINfo.TabIndex = 0
        Me.GroupBoxImportINfo.TabStop = False
        Me.GroupBoxImportINfo.Text = "Import aus Fibu"
        '
        'txtImportedDebtorCount
        '
        Me.txtImportedDebtorCount.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtImportedDebtorCount.Location = New System.Drawing.Point(259, 104)
        Me.txtImportedDebtorCount.Name = "txtImportedDebtorCount"
        Me.txtImportedDebtorCount.ReadOnly = True
        Me.txtImportedDebtorCount.Size = New System.Drawing.Size(143, 16)
        Me.txtImportedDebtorCount.TabIndex = 9
        '
        'lblImportedDebtorCount
        '
        Me.lblImportedDebtorCount.AutoSize = True
        Me.lblImportedDebtorCount.Location = New System.Drawing.Point(41, 104)
        Me.lblImportedDebtorCount.Name = "lblImportedDebtorCount"
        Me.lblImportedDebtorCount.Size = New System.Drawing.Size(188, 15)
        Me.lblImportedDebtorCount.TabIndex = 8
        Me.lblImportedDebtorCount.Text = "Anzahl gelesener Debitoren-Zeilen"
        '
        'txtImportStatus
        '
        Me.txtImportStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtImportStatus.Location = New System.Drawing.Point(259, 132)
        Me.txtImportStatus.Name = "txtImportStatus"
        Me.txtImportStatus.ReadOnly = True
        Me.txtImportStatus.Size = New System.Drawing.Size(212, 16)
        Me.txtImportStatus.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(190, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Status"
        '
        'txtImportedOPCount
        '
        Me.txtImportedOPCount.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtImportedOPCount.Location = New System.Drawing.Point(259, 76)
        Me.txtImportedOPCount.Name = "txtImportedOPCount"
        Me.txtImportedOPCount.ReadOnly = True
        Me.txtImportedOPCount.Size = New System.Drawing.Size(143, 16)
        Me.txtImportedOPCount.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(77, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Anzahl gelesener OP-Zeilen"
        '
        'txtLastImportDate
        '
        Me.txtLastImportDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastImportDate.Location = New System.Drawing.Point(259, 42)
        Me.txtLastImportDate.Name = "txtLastImportDate"
        Me.txtLastImportDate.ReadOnly = True
        Me.txtLastImportDate.Size = New System.Drawing.Size(143, 16)
        Me.txtLastImportDate.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(69, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Letzter Import Datum Uhrzeit"
        '
        'GroupBoxOPInfo
        '
        Me.GroupBoxOPInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOPInfo.Controls.Add(Me.txtLastExportOPStatus)
        Me.GroupBoxOPInfo.Controls.Add(Me.Label9)
        Me.GroupBoxOPInfo.Controls.Add(Me.txtLastExportOpFileName)
        Me.GroupBoxOPInfo.Controls.Add(Me.Label6)
        Me.GroupBoxOPInfo.Controls.Add(Me.txtLastExportOPDate)
        Me.GroupBoxOPInfo.Controls.Add(Me.Label5)
        Me.GroupBoxOPInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBoxOPInfo.Location = New System.Drawing.Point(14, 207)
        Me.GroupBoxOPInfo.Name = "GroupBoxOPInfo"
        Me.GroupBoxOPInfo.Size = New System.Drawing.Size(1157, 142)
        Me.GroupBoxOPInfo.TabIndex = 1
        Me.GroupBoxOPInfo.TabStop = False
        Me.GroupBoxOPInfo.Text = "OP-Export nach SELVEVEL"
        '
        'txtLastExportOPStatus
        '
        Me.txtLastExportOPStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastExportOPStatus.Location = New System.Drawing.Point(259, 102)
        Me.txtLastExportOPStatus.Name = "txtLastExportOPStatus"
        Me.txtLastExportOPStatus.ReadOnly = True
        Me.txtLastExportOPStatus.Size = New System.Drawing.Size(408, 16)
        Me.txtLastExportOPStatus.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(195, 102)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 15)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Status"
        '
        'txtLastExportOpFileName
        '
        Me.txtLastExportOpFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastExportOpFileName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastExportOpFileName.Location = New System.Drawing.Point(259, 69)
        Me.txtLastExportOpFileName.Name = "txtLastExportOpFileName"
        Me.txtLastExportOpFileName.ReadOnly = True
        Me.txtLastExportOpFileName.Size = New System.Drawing.Size(826, 16)
        Me.txtLastExportOpFileName.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(124, 69)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 15)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Name der Op-Datei"
        '
        'txtLastExportOPDate
        '
        Me.txtLastExportOPDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastExportOPDate.Location = New System.Drawing.Point(259, 38)
        Me.txtLastExportOPDate.Name = "txtLastExportOPDate"
        Me.txtLastExportOPDate.ReadOnly = True
        Me.txtLastExportOPDate.Size = New System.Drawing.Size(143, 16)
        Me.txtLastExportOPDate.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(77, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(157, 15)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Letzter Export Datum Uhrzeit"
        '
        'GroupBoxDebtorInfo
        '
        Me.GroupBoxDebtorInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDebtorInfo.Controls.Add(Me.txtLastExportDebtorStatus)
        Me.GroupBoxDebtorInfo.Controls.Add(Me.Label3)
        Me.GroupBoxDebtorInfo.Controls.Add(Me.txtLastExportDebtorFileName)
        Me.GroupBoxDebtorInfo.Controls.Add(Me.Label7)
        Me.GroupBoxDebtorInfo.Controls.Add(Me.txtLastExportDebtorDate)
        Me.GroupBoxDebtorInfo.Controls.Add(Me.Label8)
        Me.GroupBoxDebtorInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBoxDebtorInfo.Location = New System.Drawing.Point(14, 548)
        Me.GroupBoxDebtorInfo.Name = "GroupBoxDebtorInfo"
        Me.GroupBoxDebtorInfo.Size = New System.Drawing.Size(1157, 137)
        Me.GroupBoxDebtorInfo.TabIndex = 12
        Me.GroupBoxDebtorInfo.TabStop = False
        Me.GroupBoxDebtorInfo.Text = "Debitoren-Export nach SELVEVEL"
        '
        'txtLastExportDebtorStatus
        '
        Me.txtLastExportDebtorStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastExportDebtorStatus.Location = New System.Drawing.Point(259, 102)
        Me.txtLastExportDebtorStatus.Name = "txtLastExportDebtorStatus"
        Me.txtLastExportDebtorStatus.ReadOnly = True
        Me.txtLastExportDebtorStatus.Size = New System.Drawing.Size(408, 16)
        Me.txtLastExportDebtorStatus.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(195, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 15)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Status"
        '
        'txtLastExportDebtorFileName
        '
        Me.txtLastExportDebtorFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastExportDebtorFileName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastExportDebtorFileName.Location = New System.Drawing.Point(259, 69)
        Me.txtLastExportDebtorFileName.Name = "txtLastExportDebtorFileName"
        Me.txtLastExportDebtorFileName.ReadOnly = True
        Me.txtLastExportDebtorFileName.Size = New System.Drawing.Size(826, 16)
        Me.txtLastExportDebtorFileName.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(124, 69)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(110, 15)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Name der Op-Datei"
        '
        'txtLastExportDebtorDate
        '
        Me.txtLastExportDebtorDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastExportDebtorDate.Location = New System.Drawing.Point(259, 38)
        Me.txtLastExportDebtorDate.Name = "txtLastExportDebtorDate"
        Me.txtLastExportDebtorDate.ReadOnly = True
        Me.txtLastExportDebtorDate.Size = New System.Drawing.Size(143, 16)
        Me.txtLastExportDebtorDate.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(77, 38)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(157, 15)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Letzter Export Datum Uhrzeit"
        '
        'GroupBoxOPExportBalance
        '
        Me.GroupBoxOPExportBalance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.txtLastOPExportBalanceStatus)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.txtLastOPExportBalanceFileName)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.txtLastOPExportBalanceDate)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.TextBox1)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.Label10)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.TextBox2)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.Label11)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.TextBox3)
        Me.GroupBoxOPExportBalance.Controls.Add(Me.Label12)
        Me.GroupBoxOPExportBalance.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBoxOPExportBalance.Location = New System.Drawing.Point(14, 374)
        Me.GroupBoxOPExportBalance.Name = "GroupBoxOPExportBalance"
        Me.GroupBoxOPExportBalance.Size = New System.Drawing.Size(1157, 142)
        Me.GroupBoxOPExportBalance.TabIndex = 13
        Me.GroupBoxOPExportBalance.TabStop = False
        Me.GroupBoxOPExportBalance.Text = "OP-Ausgleichslauf"
        '
        'txtLastOPExportBalanceStatus
        '
        Me.txtLastOPExportBalanceStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastOPExportBalanceStatus.Location = New System.Drawing.Point(259, 102)
        Me.txtLastOPExportBalanceStatus.Name = "txtLastOPExportBalanceStatus"
        Me.txtLastOPExportBalanceStatus.ReadOnly = True
        Me.txtLastOPExportBalanceStatus.Size = New System.Drawing.Size(408, 16)
        Me.txtLastOPExportBalanceStatus.TabIndex = 14
        '
        'txtLastOPExportBalanceFileName
        '
        Me.txtLastOPExportBalanceFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastOPExportBalanceFileName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastOPExportBalanceFileName.Location = New System.Drawing.Point(259, 69)
        Me.txtLastOPExportBalanceFileName.Name = "txtLastOPExportBalanceFileName"
        Me.txtLastOPExportBalanceFileName.ReadOnly = True
        Me.txtLastOPExportBalanceFileName.Size = New System.Drawing.Size(826, 16)
        Me.txtLastOPExportBalanceFileName.TabIndex = 13
        '
        'txtLastOPExportBalanceDate
        '
        Me.txtLastOPExportBalanceDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLastOPExportBalanceDate.Location = New System.Drawing.Point(259, 38)
        Me.txtLastOPExportBalanceDate.Name = "txtLastOPExportBalanceDate"
        Me.txtLastOPExportBalanceDate.ReadOnly = True
        Me.txtLastOPExportBalanceDate.Size = New System.Drawing.Size(143, 16)
        Me.txtLastOPExportBalanceDate.TabIndex = 12
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(259, 102)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(408, 16)
        Me.TextBox1.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(193, 102)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(39, 15)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Status"
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Location = New System.Drawing.Point(259, 69)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(826, 16)
        Me.TextBox2.TabIndex = 5
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(66, 69)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(166, 15)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Name der Op-Ausgleichsdatei"
        '
        'TextBox3
        '
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox3.Location = New System.Drawing.Point(259, 38)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(143, 16)
        Me.TextBox3.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(7, 38)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(225, 15)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "Letzter OP-Ausgleichslauf  Datum Uhrzeit"
        '
        'frmInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1227, 730)
        Me.Controls.Add(Me.GroupBoxOPExportBalance)
        Me.Controls.Add(Me.GroupBoxDebtorInfo)
        Me.Controls.Add(Me.GroupBoxOPInfo)
        Me.Controls.Add(Me.GroupBoxImportINfo)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmInfo"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmInfo"
        Me.GroupBoxImportINfo.ResumeLayout(False)
        Me.GroupBoxImportINfo.PerformLayout()
        Me.GroupBoxOPInfo.ResumeLayout(False)
        Me.GroupBoxOPInfo.PerformLayout()
        Me.GroupBoxDebtorInfo.ResumeLayout(False)
        Me.GroupBoxDebtorInfo.PerformLayout()
        Me.GroupBoxOPExportBalance.ResumeLayout(False)
        Me.GroupBoxOPExportBalance.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBoxImportINfo As GroupBox
    Friend WithEvents txtImportStatus As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtImportedOPCount As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtLastImportDate As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBoxOPInfo As GroupBox
    Friend WithEvents txtLastExportOpFileName As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtLastExportOPDate As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtLastExportOPStatus As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents GroupBoxDebtorInfo As GroupBox
    Friend WithEvents txtLastExportDebtorStatus As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtLastExportDebtorFileName As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtLastExportDebtorDate As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtImportedDebtorCount As TextBox
    Friend WithEvents lblImportedDebtorCount As Label
    Friend WithEvents GroupBoxOPExportBalance As GroupBox
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents txtLastOPExportBalanceStatus As TextBox
    Friend WithEvents txtLastOPExportBalanceFileName As TextBox
    Friend WithEvents txtLastOPExportBalanceDate As TextBox
End Class
