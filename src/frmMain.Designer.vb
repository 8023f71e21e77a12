<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.MenuStripMain = New System.Windows.Forms.MenuStrip()
        Me.MenuMandate = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuMandateNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuMandateOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuMandateDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuMandateSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuMandateSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuExtras = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuGeneralSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuInternalFunctions = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuLicenceInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonNew = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonOpen = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripButtonSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonImport = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonGeneralSettings = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonLicenceInfo = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainerMain = New System.Windows.Forms.SplitContainer()
        Me.Tree = New SELVEVEL.clsMainTreeview()
        Me.PanelContent = New System.Windows.Forms.Panel()
        Me.MenuStripMain.SuspendLayout()
        Me.ToolStripMain.SuspendLayout()
        Me.SplitContainerMain.Panel1.SuspendLayout()
        Me.SplitContainerMain.Panel2.SuspendLayout()
        Me.SplitContainerMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStripMain
        '
        Me.MenuStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuMandate, Me.MenuData, Me.MenuExtras, Me.MenuHelp})
        Me.MenuStripMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuStripMain.Name = "MenuStripMain"
        Me.MenuStripMain.Size = New System.Drawing.Size(1184, 24)
        Me.MenuStripMain.TabIndex = 0
        '
        'MenuMandate
        '
        Me.MenuMandate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuMandateNew, Me.MenuMandateOpen, Me.MenuMandateDelete, Me.MenuMandateSave, Me.MenuMandateSeparator, Me.MenuExit})
        Me.MenuMandate.Name = "MenuMandate"
        Me.MenuMandate.Text = "&Mandant"
        '
        'MenuMandateNew
        '
        Me.MenuMandateNew.Image = Global.SELVEVEL.My.Resources.Resources._New
        Me.MenuMandateNew.Name = "MenuMandateNew"
        Me.MenuMandateNew.Text = "&Neuer Mandant..."
        '
        'MenuMandateOpen
        '
        Me.MenuMandateOpen.Name = "MenuMandateOpen"
        Me.MenuMandateOpen.Text = "Mandant ö&ffnen"
        '
        'MenuMandateDelete
        '
        Me.MenuMandateDelete.Image = Global.SELVEVEL.My.Resources.Resources.DeleteHS
        Me.MenuMandateDelete.Name = "MenuMandateDelete"
        Me.MenuMandateDelete.Text = "Mandant &löschen"
        '
        'MenuMandateSave
        '
        Me.MenuMandateSave.Image = Global.SELVEVEL.My.Resources.Resources.saveHS
        Me.MenuMandateSave.Name = "MenuMandateSave"
        Me.MenuMandateSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuMandateSave.Text = "&Speichern"
        '
        'MenuMandateSeparator
        '
        Me.MenuMandateSeparator.Name = "MenuMandateSeparator"
        '
        'MenuExit
        '
        Me.MenuExit.Name = "MenuExit"
        Me.MenuExit.Text = "&Beenden"
        '
        'MenuData
        '
        Me.MenuData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuImport})
        Me.MenuData.Name = "MenuData"
        Me.MenuData.Text = "&Daten"
        '
        'MenuImport
        '
        Me.MenuImport.Image = Global.SELVEVEL.My.Resources.Resources.RepeatHS
        Me.MenuImport.Name = "MenuImport"
        Me.MenuImport.Text = "&Importieren"
        '
        'MenuExtras
        '
        Me.MenuExtras.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuGeneralSettings, Me.MenuInternalFunctions})
        Me.MenuExtras.Name = "MenuExtras"
        Me.MenuExtras.Text = "&Extras"
        '
        'MenuGeneralSettings
        '
        Me.MenuGeneralSettings.Image = Global.SELVEVEL.My.Resources.Resources.PropertiesHS
        Me.MenuGeneralSettings.Name = "MenuGeneralSettings"
        Me.MenuGeneralSettings.Text = "Mandantenübergreifende &Einstellungen..."
        '
        'MenuInternalFunctions
        '
        Me.MenuInternalFunctions.Name = "MenuInternalFunctions"
        Me.MenuInternalFunctions.Text = "&Interne Funktionen..."
        '
        'MenuHelp
        '
        Me.MenuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuLicenceInfo})
        Me.MenuHelp.Name = "MenuHelp"
        Me.MenuHelp.Text = "&Hilfe"
        '
        'MenuLicenceInfo
        '
        Me.MenuLicenceInfo.Image = Global.SELVEVEL.My.Resources.Resources.info
        Me.MenuLicenceInfo.Name = "MenuLicenceInfo"
        Me.MenuLicenceInfo.Text = "&Lizenzinformation..."
        '
        'ToolStripMain
        '
        Me.ToolStripMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonNew, Me.ToolStripButtonOpen, Me.ToolStripButtonSave, Me.ToolStripButtonDelete, Me.ToolStripSeparator1, Me.ToolStripButtonImport, Me.ToolStripSeparator2, Me.ToolStripButtonGeneralSettings, Me.ToolStripButtonLicenceInfo})
        Me.ToolStripMain.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripMain.Name = "ToolStripMain"
        Me.ToolStripMain.Size = New System.Drawing.Size(1184, 31)
        Me.ToolStripMain.TabIndex = 1
        '
        'ToolStripButtonNew
        '
        Me.ToolStripButtonNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonNew.Image = Global.SELVEVEL.My.Resources.Resources._New
        Me.ToolStripButtonNew.Name = "ToolStripButtonNew"
        Me.ToolStripButtonNew.ToolTipText = "Neuer Mandant"
        '
        'ToolStripButtonOpen
        '
        Me.ToolStripButtonOpen.Name = "ToolStripButtonOpen"
        Me.ToolStripButtonOpen.Text = "Mandant"
        Me.ToolStripButtonOpen.ToolTipText = "Mandant öffnen"
        '
        'ToolStripButtonSave
        '
        Me.ToolStripButtonSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSave.Image = Global.SELVEVEL.My.Resources.Resources.saveHS
        Me.ToolStripButtonSave.Name = "ToolStripButtonSave"
        Me.ToolStripButtonSave.ToolTipText = "Speichern"
        '
        'ToolStripButtonDelete
        '
        Me.ToolStripButtonDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDelete.Image = Global.SELVEVEL.My.Resources.Resources.DeleteHS
        Me.ToolStripButtonDelete.Name = "ToolStripButtonDelete"
        Me.ToolStripButtonDelete.ToolTipText = "Mandant löschen"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ToolStripButtonImport
        '
        Me.ToolStripButtonImport.Image = Global.SELVEVEL.My.Resources.Resources.RepeatHS
        Me.ToolStripButtonImport.Name = "ToolStripButtonImport"
        Me.ToolStripButtonImport.Text = "Importieren"
        Me.ToolStripButtonImport.ToolTipText = "OPs und Debitoren aus der Buchhaltung importieren"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'ToolStripButtonGeneralSettings
        '
        Me.ToolStripButtonGeneralSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonGeneralSettings.Image = Global.SELVEVEL.My.Resources.Resources.PropertiesHS
        Me.ToolStripButtonGeneralSettings.Name = "ToolStripButtonGeneralSettings"
        Me.ToolStripButtonGeneralSettings.ToolTipText = "Mandantenübergreifende Einstellungen"
        '
        'ToolStripButtonLicenceInfo
        '
        Me.ToolStripButtonLicenceInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonLicenceInfo.Image = Global.SELVEVEL.My.Resources.Resources.info
        Me.ToolStripButtonLicenceInfo.Name = "ToolStripButtonLicenceInfo"
        Me.ToolStripButtonLicenceInfo.ToolTipText = "Lizenzinformation"
        '
        'SplitContainerMain
        '
        Me.SplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerMain.Location = New System.Drawing.Point(0, 55)
        Me.SplitContainerMain.Name = "SplitContainerMain"
        '
        'SplitContainerMain.Panel1
        '
        Me.SplitContainerMain.Panel1.Controls.Add(Me.Tree)
        '
        'SplitContainerMain.Panel2
        '
        Me.SplitContainerMain.Panel2.Controls.Add(Me.PanelContent)
        Me.SplitContainerMain.Size = New System.Drawing.Size(1184, 706)
        Me.SplitContainerMain.SplitterDistance = 260
        Me.SplitContainerMain.TabIndex = 2
        '
        'Tree
        '
        Me.Tree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tree.Location = New System.Drawing.Point(0, 0)
        Me.Tree.Name = "Tree"
        Me.Tree.Size = New System.Drawing.Size(260, 706)
        Me.Tree.TabIndex = 0
        '
        'PanelContent
        '
        Me.PanelContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelContent.Location = New System.Drawing.Point(0, 0)
        Me.PanelContent.Name = "PanelContent"
        Me.PanelContent.Size = New System.Drawing.Size(920, 706)
        Me.PanelContent.TabIndex = 0
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 761)
        Me.Controls.Add(Me.SplitContainerMain)
        Me.Controls.Add(Me.ToolStripMain)
        Me.Controls.Add(Me.MenuStripMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.MenuStripMain
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SELVEVEL"
        Me.MenuStripMain.ResumeLayout(False)
        Me.MenuStripMain.PerformLayout()
        Me.ToolStripMain.ResumeLayout(False)
        Me.ToolStripMain.PerformLayout()
        Me.SplitContainerMain.Panel1.ResumeLayout(False)
        Me.SplitContainerMain.Panel2.ResumeLayout(False)
        Me.SplitContainerMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStripMain As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuMandate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMandateNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMandateOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMandateDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMandateSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMandateSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExtras As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuGeneralSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuInternalFunctions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLicenceInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonOpen As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripButtonSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonGeneralSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonLicenceInfo As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainerMain As System.Windows.Forms.SplitContainer
    Friend WithEvents Tree As SELVEVEL.clsMainTreeview
    Friend WithEvents PanelContent As System.Windows.Forms.Panel
End Class
