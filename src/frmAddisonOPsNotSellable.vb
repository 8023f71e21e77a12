''' <summary>
''' This is a specific control for the ADDISON-OPs not sellables
''' </summary>
Friend Class frmAddisonOPsNotSellable
    ''' <summary>
    ''' A reference to underlying data object.
    ''' </summary>
    Private _AddisonOpsNotSellable As clsAddisonOPsNotSellable = Nothing

    ''' <summary>
    ''' Used for effective user messages
    ''' </summary>
    Private _Messenger As dekodiUniversal.Messenger = Nothing

    ''' <summary>
    ''' Holds the current data view to speed processing
    ''' </summary>
    Private _CurrentDataView As DataView = Nothing

    ''' <summary>
    ''' Toggles filter state
    ''' 0 - no filter, 1 - only items with error
    ''' </summary>
    Private _FilterToggle As Int32 = 0


    ''' <summary>
    ''' Set to true after shown
    ''' </summary>
    ''' <remarks></remarks>
    Private _HasShown As Boolean = False

    ''' <summary>
    ''' Set to True when grid has been initialsied
    ''' </summary>
    ''' <remarks></remarks>
    Private _GridInitialized As Boolean = False

    ''' <summary>
    ''' The constructor always embeds the form in a container. The Messenger is resolved once, three
    ''' Parent levels up from the logic object, so that chain must already exist when the form is
    ''' built; the export handler relies on it later.
    ''' </summary>
    Friend Sub New(ByVal AddisonOpsNotSellable As clsAddisonOPsNotSellable)
        Me.InitializeComponent()
        Me._AddisonOpsNotSellable = AddisonOpsNotSellable
        _Messenger = _AddisonOpsNotSellable.Parent.Parent.Parent.Messenger

        ' TopLevel must be False before the form can be added to another control's Controls
        ' collection, and the fill docking and missing border let it blend into that host.
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
    End Sub

    ''' <summary>
    ''' Binds the grid to its content (AddisonOPView)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDataBindings()
        ' The view is fetched only on the first bind and reused afterwards, so its RowFilter
        ' survives when the control is hidden and shown again.
        If Me._CurrentDataView Is Nothing Then
            Me._CurrentDataView = Me._AddisonOpsNotSellable.AddisonOPsNotSellableView
            'We need to rebind, because the dataview has changed
            _GridInitialized = False
        End If

        ' Columns are rebuilt only after a new view has been assigned, so later binds keep any
        ' column widths the user has changed.
        If Not _GridInitialized Then
            'Performs grid initialization
            With DataGridview1
                ' DataSource is cleared first because a data-bound DataGridView refuses Rows.Clear
                ' with an InvalidOperationException.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = Me._CurrentDataView
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                ' Automatic row sizing is switched off and the minimum height is 25, so row
                ' heights change only through the single AutoResizeRows call below.
                .RowTemplate.MinimumHeight = 25
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

                'Set bindings
                DataGridview1.DataSource = Me._CurrentDataView

                ' Columns are looked up by name in the view, so each named column must exist; a
                ' missing one yields Nothing and the With block then throws.
                With DataGridview1.Columns("ID")
                    .Visible = False
                End With

                ' HasError is hidden but stays in the view, because SetFilter filters on it.
                With DataGridview1.Columns("HasError")
                    .Visible = False
                End With

                With DataGridview1.Columns("OPKtoNr")
                    .HeaderText = "OP-Konto-Nr. " & vbCrLf & "(Debitor-Nr.)"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridview1.Columns("BelegDatum")
                    .HeaderText = "Rechnungs-" & vbCrLf & "Datum"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridview1.Columns("BelegNr")
                    .HeaderText = "Rechnungs-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridview1.Columns("Betrag")
                    .HeaderText = "Betrag"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' The separators follow the current culture: 1234567.5 shows as 1,234,567.50
                    ' under English settings and 1.234.567,50 under German ones.
                    .DefaultCellStyle.Format = "###,###,###,##0.00"
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridview1.Columns("GegenKto")
                    .HeaderText = "Gegen-" & vbCrLf & "Konto"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridview1.Columns("Buchungstext")
                    .HeaderText = "Buchungstext"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With

                With DataGridview1.Columns("Faelligkeitsdatum")
                    .HeaderText = "Fälligkeit"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridview1.Columns("Description")
                    .HeaderText = "Grund für Ausschluß"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With

                ' This is a one-time sizing pass, and rows that arrive later keep the template
                ' height.
                Me.DataGridview1.AutoResizeRows()
                Me.DataGridview1.AutoResizeColumns()

                'Set as initialised
                _GridInitialized = True

            End With

        End If

    End Sub

    Friend ReadOnly Property LogicObject() As clsAddisonOPsNotSellable
        Get
            Return Me._AddisonOpsNotSellable
        End Get
    End Property


    ''' <summary>
    ''' The first Shown or VisibleChanged event always binds. After that, a bind happens only when
    ''' the form becomes visible, so hiding it does no work.
    ''' </summary>
    Private Sub frmAddisonOPNotSellable_Shown_Or_Visible_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim DoBind As Boolean = False

        If Not Me._HasShown Then
            DoBind = True
            Me._HasShown = True
        Else
            DoBind = Me.Visible
        End If

        ' On each bind Validate runs before the filter, so the Count check below sees the rows as
        ' they are after validation.
        If DoBind Then
            SetDataBindings()
            Me._AddisonOpsNotSellable.Validate()
            ' Set filter set
            Me._FilterToggle = 1
            SetFilter()
            ' Count respects RowFilter. For example, with 10 rows and none flagged HasError the
            ' error filter gives 0, so the view falls back to all 10 rows instead of showing an
            ' empty grid.
            If Me._CurrentDataView.Count = 0 Then
                ' Remove filter set
                Me._FilterToggle = 0
                SetFilter()
            End If
        End If

    End Sub

    Private Sub ToolStripButtonExportToExcel_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButtonExportToExcel.Click
        ' Export to Excel happens only outside ASPMode; otherwise message 792 is shown. Any export
        ' exception is shown with message 79, together with its stack trace.
        If Not Me._AddisonOpsNotSellable.Parent.Parent.Parent.GeneralSettings.ASPMode Then
            Try
                clsUniversal.DataGridViewToExcel(Me.DataGridview1, True)
            Catch ex As Exception
                _Messenger.Message(79).Show(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        Else
            _Messenger.Message(792).Show()
        End If
    End Sub

    ''' <summary>
    ''' Performs filter set
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ToolStripButtonSetFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonSetFilter.Click
        ' The toggle has to be set before SetFilter is called, because SetFilter reads only the
        ' field.
        Me._FilterToggle = 1
        Me.SetFilter()
    End Sub

    ''' <summary>
    ''' Performs filter removal
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ToolStripButtonRemoveFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonRemoveFilter.Click
        ' Here the toggle is set to 0 so that SetFilter clears the row filter.
        Me._FilterToggle = 0
        Me.SetFilter()
    End Sub

    ''' <summary>
    ''' Toggles filter
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetFilter()
        ' Before the first bind the view is Nothing, so a click only changes the toggle, and the
        ' Shown handler later overwrites it.
        If Not Me._CurrentDataView Is Nothing Then
            Select Case Me._FilterToggle
                Case 0
                    ' An empty RowFilter lets every row of the view through.
                    Me._CurrentDataView.RowFilter = ""
                    Me.ToolStripLabelFilter.Text = "  Ansicht: Alle Daten"

                Case 1
                    Me._CurrentDataView.RowFilter = "HasError=True"
                    Me.ToolStripLabelFilter.Text = "  Ansicht: Nur fehlerhafte Daten."

                ' Any toggle value other than 0 or 1 leaves both the filter and the label
                ' unchanged.
                Case Else
                    Exit Sub
            End Select
        End If
    End Sub
End Class
