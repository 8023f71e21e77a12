<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgDataStatus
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgDataStatus))
        Me.GroupBoxOPs = New System.Windows.Forms.GroupBox()
        Me.LabelLabelNotSellableOpsWithFailure = New System.Windows.Forms.Label()
        Me.LabelSellableOPs = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBoxDebtors = New System.Windows.Forms.GroupBox()
        Me.LabelNotSellableDebtorsWithFailure = New System.Windows.Forms.Label()
        Me.LabelDebtorsToRework = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBoxOK = New System.Windows.Forms.PictureBox()
        Me.PictureBoxWarning = New System.Windows.Forms.PictureBox()
        Me.PictureBoxError = New System.Windows.Forms.PictureBox()
        Me.LabelStatusDescription = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.GroupBoxOPs.SuspendLayout()
        Me.GroupBoxDebtors.SuspendLayout()
        CType(Me.PictureBoxOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxOPs
        '
        Me.GroupBoxOPs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOPs.Controls.Add(Me.LabelLabelNotSellableOpsWithFailure)
        Me.GroupBoxOPs.Controls.Add(Me.LabelSellableOPs)
        Me.GroupBoxOPs.Controls.Add(Me.Label2)
        Me.GroupBoxOPs.Controls.Add(Me.Label1)
        Me.GroupBoxOPs.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxOPs.Location = New System.Drawing.Point(14, 14)
        Me.GroupBoxOPs.Name = "GroupBoxOPs"
        Me.GroupBoxOPs.Size = New System.Drawing.Size(617, 111)
        Me.GroupBoxOPs.TabIndex = 1
        Me.GroupBoxOPs.TabStop = False
        Me.GroupBoxOPs.Text = "Offene Posten"
        '
        'LabelLabelNotSellableOpsWithFailure
        '
        Me.LabelLabelNotSellableOpsWithFailure.AutoSize = True
        Me.LabelLabelNotSellableOpsWithFailure.BackColor = System.Drawing.SystemColors.Control
        Me.LabelLabelNotSellableOpsWithFailure.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLabelNotSellableOpsWithFailure.Location = New System.Drawing.Point(318, 70)
        Me.LabelLabelNotSellableOpsWithFailure.Name = "LabelLabelNotSellableOpsWithFailure"
        Me.LabelLabelNotSellableOpsWithFailure.Size = New System.Drawing.Size(0, 13)
        Me.LabelLabelNotSellableOpsWithFailure.TabIndex = 3
        Me.LabelLabelNotSellableOpsWithFailure.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelSellableOPs
        '
        Me.LabelSellableOPs.AutoSize = True
        Me.LabelSellableOPs.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSellableOPs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSellableOPs.Location = New System.Drawing.Point(318, 39)
        Me.LabelSellableOPs.Name = "LabelSellableOPs"
        Me.LabelSellableOPs.Size = New System.Drawing.Size(0, 13)
        Me.LabelSellableOPs.TabIndex = 2
        Me.LabelSellableOPs.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(146, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(157, 15)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Anzahl der fehlerhaften OPs:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(92, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Anzahl der an SELVEVEL verkaufbaren OPs:"
        '
        'GroupBoxDebtors
        '
        Me.GroupBoxDebtors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDebtors.Controls.Add(Me.LabelNotSellableDebtorsWithFailure)
        Me.GroupBoxDebtors.Controls.Add(Me.LabelDebtorsToRework)
        Me.GroupBoxDebtors.Controls.Add(Me.Label3)
        Me.GroupBoxDebtors.Controls.Add(Me.Label4)
        Me.GroupBoxDebtors.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxDebtors.Location = New System.Drawing.Point(14, 147)
        Me.GroupBoxDebtors.Name = "GroupBoxDebtors"
        Me.GroupBoxDebtors.Size = New System.Drawing.Size(617, 111)
        Me.GroupBoxDebtors.TabIndex = 2
        Me.GroupBoxDebtors.TabStop = False
        Me.GroupBoxDebtors.Text = "Debitoren"
        '
        'LabelNotSellableDebtorsWithFailure
        '
        Me.LabelNotSellableDebtorsWithFailure.AutoSize = True
        Me.LabelNotSellableDebtorsWithFailure.BackColor = System.Drawing.SystemColors.Control
        Me.LabelNotSellableDebtorsWithFailure.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNotSellableDebtorsWithFailure.Location = New System.Drawing.Point(317, 70)
        Me.LabelNotSellableDebtorsWithFailure.Name = "LabelNotSellableDebtorsWithFailure"
        Me.LabelNotSellableDebtorsWithFailure.Size = New System.Drawing.Size(0, 13)
        Me.LabelNotSellableDebtorsWithFailure.TabIndex = 4
        Me.LabelNotSellableDebtorsWithFailure.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelDebtorsToRework
        '
        Me.LabelDebtorsToRework.AutoSize = True
        Me.LabelDebtorsToRework.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDebtorsToRework.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDebtorsToRework.Location = New System.Drawing.Point(317, 39)
        Me.LabelDebtorsToRework.Name = "LabelDebtorsToRework"
        Me.LabelDebtorsToRework.Size = New System.Drawing.Size(0, 13)
        Me.LabelDebtorsToRework.TabIndex = 3
        Me.LabelDebtorsToRework.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(114, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(188, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Anzahl der fehlerhaften Debitoren:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(289, 15)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Anzahl der neuen bzw. zu überarbeitenden Debitoren:"
        '
        'PictureBoxOK
        '
        Me.PictureBoxOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxOK.BackgroundImage = CType(resources.GetObject("PictureBoxOK.BackgroundImage"), System.Drawing.Image)
        Me.PictureBoxOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBoxOK.Location = New System.Drawing.Point(21, 299)
        Me.PictureBoxOK.Name = "PictureBoxOK"
        Me.PictureBoxOK.Size = New System.Drawing.Size(45, 42)
        Me.PictureBoxOK.TabIndex = 3
        Me.PictureBoxOK.TabStop = False
        Me.PictureBoxOK.Visible = False
        '
        'PictureBoxWarning
        '
        Me.PictureBoxWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxWarning.BackgroundImage = CType(resources.GetObject("PictureBoxWarning.BackgroundImage"), System.Drawing.Image)
        Me.PictureBoxWarning.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBoxWarning.Location = New System.Drawing.Point(21, 299)
        Me.PictureBoxWarning.Name = "PictureBoxWarning"
        Me.PictureBoxWarning.Size = New System.Drawing.Size(45, 42)
        Me.PictureBoxWarning.TabIndex = 4
        Me.PictureBoxWarning.TabStop = False
        Me.PictureBoxWarning.Visible = False
        '
        'PictureBoxError
        '
        Me.PictureBoxError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxError.BackgroundImage = CType(resources.GetObject("PictureBoxError.BackgroundImage"), System.Drawing.Image)
        Me.PictureBoxError.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBoxError.Location = New System.Drawing.Point(21, 299)
        Me.PictureBoxError.Name = "PictureBoxError"
        Me.PictureBoxError.Size = New System.Drawing.Size(45, 42)
        Me.PictureBoxError.TabIndex = 5
        Me.PictureBoxError.TabStop = False
        Me.PictureBoxError.Visible = False
        '
        'LabelStatusDescription
        '
        Me.LabelStatusDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelStatusDescription.AutoSize = True
        Me.LabelStatusDescription.BackColor = System.Drawing.SystemColors.Control
        Me.LabelStatusDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelStatusDescription.Location = New System.Drawing.Point(82, 318)
        Me.LabelStatusDescription.Name = "LabelStatusDescription"
        Me.LabelStatusDescription.Size = New System.Drawing.Size(0, 13)
        Me.LabelStatusDescription.TabIndex = 6
        Me.LabelStatusDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OK_Button.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OK_Button.Location = New System.Drawing.Point(587, 428)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(78, 27)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'LabelMessage
        '
        Me.LabelMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelMessage.AutoSize = True
        Me.LabelMessage.BackColor = System.Drawing.SystemColors.Control
        Me.LabelMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMessage.Location = New System.Drawing.Point(82, 294)
        Me.LabelMessage.Name = "LabelMessage"
        Me.LabelMessage.Size = New System.Drawing.Size(0, 13)
        Me.LabelMessage.TabIndex = 7
        Me.LabelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dlgDataStatus
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(679, 468)
        Me.Controls.Add(Me.LabelMessage)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.LabelStatusDescription)
        Me.Controls.Add(Me.PictureBoxError)
        Me.Controls.Add(Me.PictureBoxWarning)
        Me.Controls.Add(Me.PictureBoxOK)
        Me.Controls.Add(Me.GroupBoxDebtors)
        Me.Controls.Add(Me.GroupBoxOPs)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgDataStatus"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Statusmeldung"
        Me.GroupBoxOPs.ResumeLayout(False)
        Me.GroupBoxOPs.PerformLayout()
        Me.GroupBoxDebtors.ResumeLayout(False)
        Me.GroupBoxDebtors.PerformLayout()
        CType(Me.PictureBoxOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxWarning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBoxOPs As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxDebtors As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelLabelNotSellableOpsWithFailure As System.Windows.Forms.Label
    Friend WithEvents LabelSellableOPs As System.Windows.Forms.Label
    Friend WithEvents PictureBoxOK As System.Windows.Forms.PictureBox
    Friend WithEvents LabelNotSellableDebtorsWithFailure As System.Windows.Forms.Label
    Friend WithEvents LabelDebtorsToRework As System.Windows.Forms.Label
    Friend WithEvents PictureBoxWarning As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxError As System.Windows.Forms.PictureBox
    Friend WithEvents LabelStatusDescription As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents LabelMessage As System.Windows.Forms.Label

End Class
