''' <summary>
''' Shows open-item booking records from a clsDatevOps object in a read-only grid, either embedded
''' and docked inside a parent or as a separate centered window. The constructor stores the logic
''' object, an optional debtor filter and an optional invoice number to jump to. Each time the form
''' is first shown or becomes visible again, SetDatabindings builds or reuses the DataView,
''' configures the columns once per view, and selects the matching invoice row. The debtor and
''' invoice values are then cleared, so they apply to one binding only. Escape closes the window
''' only in standalone mode.
''' </summary>
Friend Class frmDatevOPs

    Private _DatevOps As clsDatevOps = Nothing
    Private _CurrentDataView As DataView = Nothing
    ''' <summary>
    ''' Debtor account filter: 0 means no filter, a positive value limits rows to that OPKtoNr. It
    ''' is reset to 0 after the first binding.
    ''' </summary>
    Private _Debtor As Integer = 0
    ''' <summary>
    ''' Invoice number whose row is selected and scrolled into view on the next binding, then
    ''' cleared.
    ''' </summary>
    Private _RGNr As String = ""
    Private _HasShown As Boolean = False
    ''' <summary>
    ''' True once the columns have been set up for the current view, so a later re-show skips the
    ''' column setup.
    ''' </summary>
    Private _GridInitialized As Boolean = False
    Private _Standalone As Boolean = False

    Friend Sub New(ByVal DatevOps As clsDatevOps, Standalone As Boolean, ByVal Debtor As Integer, ByVal RgNr As String)

        InitializeComponent()
        ' Lets the form see key presses before the focused grid does, so the Escape handler fires
        ' while the grid has focus.
        Me.KeyPreview = True

        _DatevOps = DatevOps
        _RGNr = RgNr
        _Debtor = Debtor
        _Standalone = Standalone

        If Not _Standalone Then
            ' A form must be non top-level to be added to another control's Controls collection
            ' and fill it.
            Me.TopLevel = False
            Me.Dock = DockStyle.Fill
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        End If

        If _Standalone Then
            Me.Width = 900
            Me.TopLevel = True
            Me.CenterToScreen()
        End If


    End Sub

    Private Sub SetDatabindings()

        ' The view is rebuilt when there is none, or when a debtor filter is still pending from
        ' the constructor. An empty debtor view stays in place on the next show.
        If _CurrentDataView Is Nothing OrElse _Debtor <> 0 Then
            If _Debtor = 0 Then
                _CurrentDataView = _DatevOps.DatevOpsView("", "")
            End If
            If _Debtor > 0 Then
                Me.Text = "Datev-OP-Anzeige Kto-Nr.: " & _Debtor.ToString.Trim
                _CurrentDataView = _DatevOps.DatevOpsView("OPKtoNr=" & _Debtor.ToString, "")
            End If
            _GridInitialized = False
        End If

        If Not _GridInitialized Then
            ' The data source has to be detached first, because a bound grid does not allow its
            ' rows to be cleared directly.
            With DataGridview1
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()

                ' Binding the view generates one column per view column, so each named column
                ' below must exist in the view.
                .DataSource = _CurrentDataView
                .ReadOnly = True
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                ' Columns are sized to their content first; the fixed widths set below then
                ' override that for selected columns.
                .AutoResizeColumns()

                DataGridview1.Columns("ID").Visible = False
                With DataGridview1.Columns("OPKtoNr")
                    .HeaderText = "OP-Konto-Nr. " & vbNewLine & "(Debitor-Nr.)"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .Width = 100
                End With
                With DataGridview1.Columns("RgDate")
                    .HeaderText = "Rechnungs-" & vbNewLine & "Datum"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .Width = 80
                End With
                With DataGridview1.Columns("RGNr")
                    .HeaderText = "Rechnungs-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .Width = 100
                End With
                With DataGridview1.Columns("SollHaben")
                    .HeaderText = "Soll / Haben"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                With DataGridview1.Columns("UmsatzBasisW") 'Umsatz"
                    .HeaderText = "Umsatz" & vbNewLine & "in Basiswährung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Thousands separators and two decimals, using the current culture's
                    ' separators, e.g. 1234567.5 shows as 1,234,567.50.
                    .DefaultCellStyle.Format = "###,###,###,##0.00"
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With DataGridview1.Columns("EingegUmsatz") 'Umsatz"
                    .HeaderText = "Eingegebener" & vbNewLine & "Umsatz"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Format = "###,###,###,##0.00"
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With DataGridview1.Columns("EingegWaehr")
                    .HeaderText = "Eingegebene" & vbNewLine & "Währung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                With DataGridview1.Columns("GegenKto")
                    .HeaderText = "Gegen-" & vbNewLine & "Konto"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With DataGridview1.Columns("BuchText")
                    .HeaderText = "Buchungstext"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                With DataGridview1.Columns("Faelligkeit")
                    .HeaderText = "Fälligkeit"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With DataGridview1.Columns("VorlaufYear")
                    .HeaderText = "Vorlauf-" & vbNewLine & "Jahr"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With DataGridview1.Columns("VorlaufMonth")
                    .HeaderText = "Vorlauf-" & vbNewLine & "Monat"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With DataGridview1.Columns("VorlaufRunningNo")
                    .HeaderText = "Vorlauf" & vbNewLine & "lfd. Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                _GridInitialized = True
            End With 'DatagridView1
        End If


        ' With a debtor filter, every row has the same account, so the account and entered-amount
        ' columns are hidden. After _Debtor is reset they are not hidden again, but they stay
        ' hidden because the grid is not rebuilt.
        If _Debtor > 0 Then
            With DataGridview1
                .Columns("OPKtoNr").Visible = False
                .Columns("EingegUmsatz").Visible = False
                .Columns("EingegWaehr").Visible = False
            End With
        End If


        ' The first row whose RGNr text equals _RGNr exactly is selected. The trim applies only to
        ' the emptiness check, so "4711 " would not match a cell holding "4711".
        If DataGridview1.DataSource IsNot Nothing AndAlso _RGNr.Trim.Length > 0 Then

            For Each _row As DataGridViewRow In DataGridview1.Rows
                If _row.Cells("RGNr").Value.ToString = _RGNr Then
                    DataGridview1.FirstDisplayedScrollingRowIndex = _row.Index
                    _row.Selected = True
                    Exit For
                End If
            Next
        End If

        ' Clearing both values makes the filter and the jump-to-invoice one-shot, so a later
        ' re-show keeps the current view and selection.
        _RGNr = ""
        _Debtor = 0

    End Sub

    ''' <summary>
    ''' Gives callers access to the logic object passed to the constructor.
    ''' </summary>
    Friend ReadOnly Property LogicObject() As clsDatevOps
        Get
            Return _DatevOps
        End Get
    End Property

    ''' <summary>
    ''' Whichever event arrives first does the initial binding. After that, a binding happens only
    ''' when the form becomes visible, so hiding it does not rebind.
    ''' </summary>
    Private Sub frmDatevOP_Shown_Or_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim _DoSetDataBinding As Boolean = False
        If Not _HasShown Then
            _DoSetDataBinding = True
            _HasShown = True
        Else
            _DoSetDataBinding = Me.Visible
        End If

        If _DoSetDataBinding Then
            SetDatabindings()
        End If
    End Sub

    Private Sub frmDatevOP_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' An embedded form has no window of its own to close, so Escape is handled only in
        ' standalone mode.
        If _Standalone Then
            If e.KeyCode = Keys.Escape Then
                Close()
            End If
        End If
    End Sub
End Class
