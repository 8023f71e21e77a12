Imports ixnoviaUniversal

''' <summary>
''' Page of the SELVEVEL OPs of the current mandate with the per-obligo sums of the last export.
''' Here the OPs are exported to SELVEVEL, followed by the Meldungsfax of the mandate's factoring
''' type; single OPs can be excluded by hand, and the flags Reklamiert and Bonusgutschrift set.
''' </summary>
Friend Class frmSELVEVELOps

    Friend Sub New(ByVal DFBOPs As clsDFBOPs)
        InitializeComponent()
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _DFBOPs = DFBOPs
        _Session = _DFBOPs.Parent.Parent
        _Messenger = _DFBOPs.Parent.Parent.Parent.Messenger
    End Sub

    Private _DFBOPs As clsDFBOPs = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As Messenger = Nothing

#Region "Bindings"
    Private Sub SetDatabindings()
        ' A missing or empty view forces a rebind and a full rebuild of the columns.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _DFBOPs.DFBOPsView
            _GridInitialized = False
        End If
        If Not _GridInitialized Then
            With DataGridview1
                ' The data source must be detached first, because a data-bound grid refuses to
                ' clear its rows programmatically.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                ' Only the two flags that the transform keeps are the user's to set.
                For Each col As DataGridViewColumn In .Columns
                    col.ReadOnly = Not (col.Name = "Reklamiert" Or col.Name = "Bonusgutschrift")
                    col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                .Columns("ID").Visible = False
                .Columns("ReferenzInfo").Visible = False
                .Columns("Reserve").Visible = False
                .Columns("SELVEVELObligoNr").HeaderText = "Obligo-" & vbCrLf & "Nr."
                .Columns("DebitorenKontoNr").HeaderText = "Debitor" & vbCrLf & "Konto-Nr."
                .Columns("Buchungsschluessel").HeaderText = "Buchungs-" & vbCrLf & "schlüssel"
                .Columns("Betrag_Vorzeichen").HeaderText = "Vor-" & vbCrLf & "zeichen"
                .Columns("Betrag_Brutto").HeaderText = "Betrag" & vbCrLf & "brutto"
                .Columns("Betrag_Brutto").DefaultCellStyle.Format = "###,###,##0.00"
                .Columns("Beleg_Nr").HeaderText = "Beleg-Nr." & vbCrLf & "SELVEVEL"
                .Columns("Beleg_Nr_Original").HeaderText = "Beleg-Nr." & vbCrLf & "Buchhaltung"
                .Columns("Beleg_Datum").HeaderText = "Beleg-" & vbCrLf & "Datum"
                .Columns("Faelligkeit_Datum").HeaderText = "Fälligkeit"
                .Columns("Waehrung_Code").HeaderText = "Währung"
                .Columns("UeberLimit").HeaderText = "Über" & vbCrLf & "Limit"
                .Columns("Reklamiert").HeaderText = "Reklamiert"
                .Columns("Bonusgutschrift").HeaderText = "Bonus-" & vbCrLf & "gutschrift"
                For Each ColName As String In {"SELVEVELObligoNr", "DebitorenKontoNr", "Buchungsschluessel", "Betrag_Brutto", "Beleg_Nr", "Beleg_Nr_Original", "Beleg_Datum", "Faelligkeit_Datum"}
                    .Columns(ColName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Next
                .AutoResizeColumns()
            End With
            _GridInitialized = True
        End If
        If DataGridview2.DataSource Is Nothing Then
            With DataGridview2
                .DataSource = _DFBOPs.SELVEVELObligoSumsView
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .Columns("SELVEVELObligoNr").HeaderText = "Obligo-Nr."
                .Columns("CurrencyCode").HeaderText = "Währung"
                .Columns("S_Positions").HeaderText = "Posten Soll"
                .Columns("H_Positions").HeaderText = "Posten Haben"
                .Columns("S_Amount").HeaderText = "Summe Soll"
                .Columns("H_Amount").HeaderText = "Summe Haben"
                .Columns("S_Amount").DefaultCellStyle.Format = "###,###,##0.00"
                .Columns("H_Amount").DefaultCellStyle.Format = "###,###,##0.00"
                For Each col As DataGridViewColumn In .Columns
                    col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    If col.Name <> "CurrencyCode" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Next
                .AutoResizeColumns()
            End With
        End If
    End Sub

    ''' <summary>
    ''' The obligo filter offers all obligos that have OPs; the first entry shows all OPs.
    ''' </summary>
    Private Sub SetObligoFilterItems()
        ToolStripComboBoxObligo.Items.Clear()
        ToolStripComboBoxObligo.Items.Add("Alle")
        For Each ObligoNo As Integer In _DFBOPs.ObligosWithOP
            ToolStripComboBoxObligo.Items.Add(ObligoNo.ToString)
        Next
        ToolStripComboBoxObligo.SelectedIndex = 0
    End Sub

    Private _CurrentDataView As DataView = Nothing

#End Region

#Region "Private variables"
    Private _GridInitialized As Boolean = False
    Private _HasShown As Boolean = False
#End Region

#Region "Properties"

    Friend ReadOnly Property LogicObject As clsDFBOPs
        Get
            Return _DFBOPs
        End Get
    End Property
#End Region

#Region "Buttons"

    Private Sub ToolStripButtonExportOPs_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExportOPs.Click
        ' Clearing the current cell ends an open edit, so a changed flag reaches the data before
        ' the OPs are written.
        DataGridview1.CurrentCell = Nothing
        ExportOPs(AddressOf AskDialog)
    End Sub

    ''' <summary>
    ''' Shows a Meldungsfax dialog modally and tells whether it was confirmed with OK.
    ''' </summary>
    Private Function AskDialog(ByVal Dlg As Form) As Boolean
        Return Dlg.ShowDialog() = DialogResult.OK
    End Function

    ''' <summary>
    ''' The OP export: writes the OP file into the SELVEVEL export folder, then the Meldungsfax of
    ''' the mandate's factoring type (cooperative: Word document from the template; comfort: the
    ''' printed Einreichungsliste), and saves the mandate. AskDialog shows the Meldungsfax dialog
    ''' it is given and returns True for OK. Returns the number of OPs written, or -1 when nothing
    ''' was written.
    ''' </summary>
    Friend Function ExportOPs(ByVal AskDialog As Func(Of Form, Boolean)) As Integer
        Dim Count As Integer = -1
        Dim DlgComfort As dlgMeldungsfaxKomfortFactoring = Nothing

        If _Session.MandateSettings.Validate(clsSELVEVELBase.ValdiationLevels.Export).MessageID <> -1 Then
            _Messenger.Message(778).Show()
            Return -1
        End If

        Dim FactoringTypeID As Integer = _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID

        ' The comfort dialog proposes the next list number from the last export date, which the
        ' export sets to now; so it is asked before the export.
        If FactoringTypeID = 1 Then
            DlgComfort = New dlgMeldungsfaxKomfortFactoring(_DFBOPs)
            If Not AskDialog(DlgComfort) Then
                DlgComfort.Dispose()
                Return -1
            End If
        End If

        Try
            Count = _DFBOPs.WriteOPsMain()

            If Count > 0 Then
                _Messenger.Message(850).Show(Count.ToString, _Session.MandateSettings.MandateSettingsRow.LastExportOPFileName)
            Else
                _Messenger.Message(851).Show()
            End If

            ' The cooperative fax lists the obligo sums, which only the export fills.
            If Count > 0 AndAlso FactoringTypeID = 0 Then
                Using DlgCooperative As New dlgMeldungsfaxKoopFactoring(_DFBOPs)
                    If AskDialog(DlgCooperative) Then
                        _DFBOPs.CreateSELVEVELFaxCooperativeFactoring(DlgCooperative.KtoAzgNr.ToString, Format(DlgCooperative.KtoAzgDate, "dd.MM.yyyy"), DlgCooperative.ScheckNr)
                    End If
                End Using
            End If

            If Count > 0 AndAlso FactoringTypeID = 1 Then
                With _Session.MandateSettings.MandateSettingsRow
                    .LastExportOPPresentationListNo = DlgComfort.NewPresentationListNo
                    .AcceptChanges()
                End With
                _DFBOPs.CreateSELVEVELFaxComfortFactoring(DlgComfort.NewPresentationListNo, Me.Bounds)
            End If

        Catch ex As clsDFBOPs.MappedSELVEVELObligoDoesNotExist
            ' The exception's text is the number of the obligo that an included account names.
            _Messenger.Message(859).Show(ex.Message)
        Catch ex As clsDFBOPs.CreateFaxException
            _Messenger.Message(852).Show(ex.Message)
        Catch ex As Exception
            ' As in the debtor export, any other failure (e.g. no printer installed) is shown, and
            ' what was done so far is saved.
            _Messenger.Message(860).Show(ex.Message & ControlChars.NewLine & ex.StackTrace)
        Finally
            If DlgComfort IsNot Nothing Then DlgComfort.Dispose()
        End Try

        _Session.Save(False)
        Return Count
    End Function

    Private Sub ToolStripButtonExcludeOP_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExcludeOP.Click
        Dim ID As Integer = -1
        If DataGridview1.CurrentRow Is Nothing OrElse Not Int32.TryParse(DataGridview1.CurrentRow.Cells("ID").Value.ToString, ID) Then
            _Messenger.Message(853).Show()
            Exit Sub
        End If
        ' The OP is recorded as sent ("Manueller Ausschluß") and leaves the list.
        _DFBOPs.SetOPSended(ID)
    End Sub

    Private Sub ToolStripComboBoxObligo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolStripComboBoxObligo.SelectedIndexChanged
        If _CurrentDataView Is Nothing Then Exit Sub
        If ToolStripComboBoxObligo.SelectedIndex <= 0 Then
            _CurrentDataView.RowFilter = ""
        Else
            _CurrentDataView.RowFilter = "SELVEVELObligoNr=" & ToolStripComboBoxObligo.SelectedItem.ToString
        End If
    End Sub
#End Region

#Region "Form events"
    Private Sub frmSELVEVELOps_Shown_Or_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim doBind As Boolean = False
        ' The first event always rebinds; later ones rebind only when becoming visible.
        If Not _HasShown Then
            _HasShown = True
            doBind = True
        Else
            doBind = Me.Visible
        End If
        If doBind Then
            SetDatabindings()
            ' The OPs may have been read anew while the page was hidden.
            SetObligoFilterItems()
        End If
    End Sub

    Private Sub DataGridview1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridview1.CurrentCellDirtyStateChanged
        ' A check box click is committed at once rather than when the cell is left.
        If DataGridview1.IsCurrentCellDirty Then
            DataGridview1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' A double-click on an OP row shows the imported OPs of the row's debtor in a window of their
    ''' own, with the row's original invoice number selected.
    ''' </summary>
    Private Sub DataGridview1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridview1.CellDoubleClick
        Dim OP As DataRowView = If(e.RowIndex < 0, Nothing, TryCast(DataGridview1.Rows(e.RowIndex).DataBoundItem, DataRowView))
        If OP Is Nothing Then Exit Sub
        Dim Debtor As Integer = CInt(OP("DebitorenKontoNr"))
        Dim RgNr As String = OP("Beleg_Nr_Original").ToString
        If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then
            Call New frmAddisonOPs(_Session.Addison.AddisonOPs, True, Debtor, RgNr).Show()
        Else
            Call New frmDatevOPs(_Session.Datev.DatevOps, True, Debtor, RgNr).Show()
        End If
    End Sub

    Private Sub DataGridview1_MouseWheel(sender As Object, e As MouseEventArgs) Handles DataGridview1.MouseWheel
        ' Scrolling with the wheel discards any uncommitted cell edit.
        DataGridview1.CancelEdit()
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridview1.DataError, DataGridview2.DataError
        ' Handling this event suppresses the grid's default error dialog.
        e.Cancel = True
    End Sub

#End Region
End Class
