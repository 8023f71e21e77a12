''' <summary>
''' Shows a data view supplied by the owning object in a read-only grid, and lets the user switch
''' between all rows and only rows whose HasError is True, or export the grid to Excel. The form has
''' no border, fills its parent and is not top-level, so it is hosted inside another control.
''' Whenever it is displayed, it binds the grid once, calls Validate on the owner and then applies
''' the error filter. If the filter leaves no rows, it falls back to showing all rows.
''' _CurrentDataView, _FilterToggle and _GridInitialized are shared between the event handlers and
''' SetFilter.
''' </summary>
Friend Class frmDatevOPNotSellable
    Private _DatevNotSellableOps As clsDatevOPsNotSellable = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _CurrentDataView As DataView = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing
    ''' <summary>
    ''' 0 means no row filter and 1 means HasError=True; any other value makes SetFilter leave the
    ''' current filter unchanged.
    ''' </summary>
    Private _FilterToggle As Integer = 0
    ''' <summary>
    ''' Lets the first Shown or VisibleChanged event refresh the data even before Visible is
    ''' checked.
    ''' </summary>
    Private _HasShown As Boolean = False
    Private _GridInitialized As Boolean = False

    Friend Sub New(ByVal DatevNotSellableOps As clsDatevOPsNotSellable)
        Me.InitializeComponent()

        _DatevNotSellableOps = DatevNotSellableOps

        ' Walks the parent chain once at construction, so every link must already be set when the
        ' form is created.
        _Messenger = _DatevNotSellableOps.Parent.Parent.Datev.Parent.Parent.Messenger
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = FormBorderStyle.None

    End Sub


    Private Sub SetDataBindings()
        If _CurrentDataView Is Nothing Then
            _CurrentDataView = _DatevNotSellableOps.DatevOPsNotSellableView
            _GridInitialized = False
        End If
        If _GridInitialized = False Then
            With Me.DataGridview1
                ' The DataSource is detached first because a data-bound grid does not allow
                ' Rows.Clear.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                .ShowRowErrors = True
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                .RowTemplate.MinimumHeight = 25

                Me.DataGridview1.Columns("ID").Visible = False
                Me.DataGridview1.Columns("HasError").Visible = False


                Dim OPKtoNr As DataGridViewColumn = Me.DataGridview1.Columns("OPKtoNr")
                OPKtoNr.HeaderText = "OP-Konto-Nr. " & vbCrLf & "(Debitor-Nr.)"
                OPKtoNr.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                OPKtoNr.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                Dim RgDatum As DataGridViewColumn = Me.DataGridview1.Columns("RgDate")
                RgDatum.HeaderText = "Rechnungs-" & vbCrLf & "Datum"
                RgDatum.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                RgDatum.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                Dim Gegenkonto As DataGridViewColumn = Me.DataGridview1.Columns("GegenKto")
                Gegenkonto.HeaderText = "Gegen-" & vbCrLf & "Konto"
                Gegenkonto.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Gegenkonto.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                Dim RGNummer As DataGridViewColumn = Me.DataGridview1.Columns("RGNr")
                RGNummer.HeaderText = "Rechnungs-Nr."
                RGNummer.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                RGNummer.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                Dim UmsatzBasisW As DataGridViewColumn = Me.DataGridview1.Columns("UmsatzBasisW")
                UmsatzBasisW.HeaderText = "Umsatz" & vbCrLf & "in Basiswährung"
                UmsatzBasisW.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' The digit separators come from the current culture, so 1234567.5 shows as
                ' 1,234,567.50 in English and as 1.234.567,50 in German.
                UmsatzBasisW.DefaultCellStyle.Format = "###,###,###,##0.00"
                UmsatzBasisW.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight


                Dim Buchtext As DataGridViewColumn = Me.DataGridview1.Columns("BuchText")
                Buchtext.HeaderText = "Buchungstext"
                Buchtext.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                Dim errdescr As DataGridViewColumn = Me.DataGridview1.Columns("Description")
                errdescr.HeaderText = "Grund für Ausschluß"
                errdescr.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                Me.DataGridview1.Columns("HasError").Visible = False

                ' Sizing runs after all headers are set, because the two-line headers change the
                ' widths and heights needed.
                Me.DataGridview1.AutoResizeColumns()
                Me.DataGridview1.AutoResizeRows()

                _GridInitialized = True
            End With
        End If
    End Sub
    ''' <summary>
    ''' VisibleChanged fires on hide as well as show. After the first call, a refresh runs only when
    ''' the form becomes visible.
    ''' </summary>
    Private Sub frmDatevOPNotSellable_Shown_Or_VisibleChanged(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim DoInc As Boolean = False
        If _HasShown = False Then
            DoInc = True
            _HasShown = True
        Else
            DoInc = Me.Visible
        End If
        If DoInc = True Then
            Me.SetDataBindings()
            ' Validate runs after binding, so the filter below is applied to the rows as they
            ' stand after it.
            _DatevNotSellableOps.Validate()

            _FilterToggle = 1
            Me.SetFilter()

            ' DataView.Count reflects the RowFilter. For example, if no row has HasError True, the
            ' count is 0 and the view reverts to all rows.
            If _CurrentDataView.Count = 0 Then
                _FilterToggle = 0
                Me.SetFilter()
            End If
        End If

    End Sub
    Private Sub ToolStripButtonExportToExcel_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExportToExcel.Click
        ' Export is only offered outside ASPMode. Any failure during export is reported with
        ' message 79, including the stack trace.
        If _DatevNotSellableOps.Parent.Parent.Parent.GeneralSettings.ASPMode = False Then
            Try
                clsUniversal.DataGridViewToExcel(Me.DataGridview1, True)
            Catch ex As Exception
                _Messenger.Message(79).Show(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        Else
            _Messenger.Message(792).Show()
        End If

    End Sub

    Private Sub ToolStripButtonSetFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSetFilter.Click
        _FilterToggle = 1
        Me.SetFilter()
    End Sub
    Private Sub ToolStripButtonRemoveFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemoveFilter.Click
        _FilterToggle = 0
        Me.SetFilter()
    End Sub
    ''' <summary>
    ''' Does nothing until SetDataBindings has assigned the view, which covers toolbar clicks made
    ''' before the first display. The label is updated together with the filter.
    ''' </summary>
    Private Sub SetFilter()
        If _CurrentDataView IsNot Nothing Then

            Select Case _FilterToggle
                Case 0
                    _CurrentDataView.RowFilter = ""
                    ToolStripLabelFilter.Text = "  Ansicht: Alle Daten"
                Case 1
                    _CurrentDataView.RowFilter = "HasError=True"
                    ToolStripLabelFilter.Text = "  Ansicht: Nur fehlerhafte Daten."
            End Select

        End If

    End Sub


End Class
