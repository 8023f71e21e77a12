<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgMeldungsfaxKoopFactoring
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
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.TextBoxKontoauszugNr = New System.Windows.Forms.TextBox()
    Me.TextBoxKontoauszugDatum = New System.Windows.Forms.TextBox()
    Me.TextBoxScheckNr = New System.Windows.Forms.TextBox()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(216, 272)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 1
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(170, 33)
    Me.TableLayoutPanel1.TabIndex = 0
    '
    'OK_Button
    '
    Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.OK_Button.Location = New System.Drawing.Point(3, 3)
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(78, 27)
    Me.OK_Button.TabIndex = 0
    Me.OK_Button.Text = "OK"
    '
    'Cancel_Button
    '
    Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.Cancel_Button.Location = New System.Drawing.Point(88, 3)
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(78, 27)
    Me.Cancel_Button.TabIndex = 1
    Me.Cancel_Button.Text = "Abbrechen"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(14, 30)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(340, 15)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "Verbuchung der Zahlungseingänge Debitoren bis einschließlich"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(14, 83)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(97, 15)
    Me.Label2.TabIndex = 2
    Me.Label2.Text = "Kontoauszug-Nr."
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(230, 83)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(31, 15)
    Me.Label3.TabIndex = 3
    Me.Label3.Text = "vom"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(14, 157)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(285, 15)
    Me.Label4.TabIndex = 4
    Me.Label4.Text = "Eingereichte Schecks sind verbucht bis einschließlich"
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(40, 196)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(69, 15)
    Me.Label5.TabIndex = 5
    Me.Label5.Text = "Scheckr-Nr."
    '
    'TextBoxKontoauszugNr
    '
    Me.TextBoxKontoauszugNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBoxKontoauszugNr.Location = New System.Drawing.Point(121, 80)
    Me.TextBoxKontoauszugNr.Name = "TextBoxKontoauszugNr"
    Me.TextBoxKontoauszugNr.Size = New System.Drawing.Size(90, 23)
    Me.TextBoxKontoauszugNr.TabIndex = 6
    '
    'TextBoxKontoauszugDatum
    '
    Me.TextBoxKontoauszugDatum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBoxKontoauszugDatum.Location = New System.Drawing.Point(268, 80)
    Me.TextBoxKontoauszugDatum.Name = "TextBoxKontoauszugDatum"
    Me.TextBoxKontoauszugDatum.Size = New System.Drawing.Size(90, 23)
    Me.TextBoxKontoauszugDatum.TabIndex = 7
    '
    'TextBoxScheckNr
    '
    Me.TextBoxScheckNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBoxScheckNr.Location = New System.Drawing.Point(121, 193)
    Me.TextBoxScheckNr.Name = "TextBoxScheckNr"
    Me.TextBoxScheckNr.Size = New System.Drawing.Size(90, 23)
    Me.TextBoxScheckNr.TabIndex = 8
    '
    'dlgMeldungsfaxKoopFactoring
    '
    Me.AcceptButton = Me.OK_Button
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(400, 319)
    Me.Controls.Add(Me.TextBoxScheckNr)
    Me.Controls.Add(Me.TextBoxKontoauszugDatum)
    Me.Controls.Add(Me.TextBoxKontoauszugNr)
    Me.Controls.Add(Me.Label5)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "dlgMeldungsfaxKoopFactoring"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Daten für Meldungsfax"
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents TextBoxKontoauszugNr As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxKontoauszugDatum As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxScheckNr As System.Windows.Forms.TextBox

End Class
