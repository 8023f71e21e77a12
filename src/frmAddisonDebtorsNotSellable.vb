' An embedded, borderless form that lists debtors from the logic object's data view in a read-only
' grid and lets the user move them to a knock-out list. On the first show, and each time it
' becomes visible again, it binds the grid once, runs the logic object's Validate, filters to rows
' with HasError set (falling back to all rows when none match) and hides the detail columns.
' Filter and column-hide state live in two integer toggles. Toolbar buttons set these toggles
' before calling SetFilter or HideColumns. Messages come from the messenger taken from the logic
' object's parent chain.
Imports System.ComponentModel
Imports dekodiUniversal

Friend Class frmAddisonDebtorsNotSellable
    Private _AddisonDebtorsNotSellable As clsAddisonDebtorsNotSellable = Nothing
    Private _Messenger As Messenger = Nothing
    Private _CurrentDataView As DataView = Nothing
    ''' <summary>
    ''' 0 clears the row filter and 1 shows only rows where HasError is True; SetFilter ignores any
    ''' other value.
    ''' </summary>
    Private _FilterToggle As Integer = 0
    ''' <summary>
    ''' 0 shows the detail columns in HideColumns and any other value hides them.
    ''' </summary>
    Private _HideToggle As Integer = 0
    ''' <summary>
    ''' Lets the very first Shown or VisibleChanged event through whatever the Visible state is.
    ''' </summary>
    Private _HasShown As Boolean = False
    ''' <summary>
    ''' Keeps SetDataBinding from rebuilding and restyling the columns on every show.
    ''' </summary>
    Private _GridInitialized As Boolean = False

    Friend Sub New(AddisonDebtorsNotSellable As clsAddisonDebtorsNotSellable)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.TopLevel = False
        ' With TopLevel off, Fill docking and no border, the form can sit inside a host container
        ' and fill it.
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ' Lets F5 reach the form's KeyDown handler even while the grid has focus.
        Me.KeyPreview = True

        _AddisonDebtorsNotSellable = AddisonDebtorsNotSellable
        ' Resolved once here, so the argument and its three-level parent chain must already be set
        ' when the form is built.
        _Messenger = _AddisonDebtorsNotSellable.Parent.Parent.Parent.Messenger

    End Sub
    ''' <summary>
    ''' Binds the grid to the logic object's view and styles its columns, but only when the view is
    ''' missing or empty or the grid is not yet initialized.
    ''' </summary>
    Private Sub SetDataBinding()

        ' Count honours the current RowFilter, so a filter that leaves zero rows also causes the
        ' view to be fetched again and the columns rebuilt.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _AddisonDebtorsNotSellable.AddisonDebtorsNotSellableView
            _GridInitialized = False
        End If

        If Not _GridInitialized Then

            With DataGridview1

                ' The grid is unbound before its rows are cleared, then rebound so that columns
                ' are generated from the view; the column lookups below expect these exact view
                ' column names.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ReadOnly = True
                .ShowRowErrors = True
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                .RowTemplate.MinimumHeight = 25

                ' Both stay in the grid while hidden: ID is read by the exclude-debtor action, and
                ' the filter tests HasError.
                DataGridview1.Columns("ID").Visible = False
                DataGridview1.Columns("HasError").Visible = False

                With DataGridview1.Columns("KtoNr")
                    .HeaderText = "Debitor" & vbNewLine & "Konto-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Kurzbezeichnung")
                    .HeaderText = "Kurzbezeichnung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Langbezeichnung")
                    .HeaderText = "Langbezeichnung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Name1")
                    .HeaderText = "Name 1"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Name2")
                    .HeaderText = "Name 2"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Strasse")
                    .HeaderText = "Strasse"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("PLZ")
                    .HeaderText = "PLZ"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Ort")
                    .HeaderText = "Ort"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Land")
                    .HeaderText = "Länderkennzeichen"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("USTID")
                    .HeaderText = "USt.-Ident.-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Sortierschluessel")
                    .HeaderText = "Sortier-" & vbNewLine & "schlüssel"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                With DataGridview1.Columns("Kreditlimit")
                    .HeaderText = "Kreditlimit"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                ' The grid itself is read-only, so this column is not editable even though it has
                ' no ReadOnly setting of its own.
                With DataGridview1.Columns("Description")
                    .HeaderText = "Fehlerbeschreibung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                ' Sizing runs after the headers are set, so two-line headers such as the account
                ' number are measured in full.
                .AutoResizeColumns()
                .AutoResizeRows()

            End With

            _GridInitialized = True

        End If

    End Sub

    Friend ReadOnly Property LogicObject() As clsAddisonDebtorsNotSellable
        Get
            Return _AddisonDebtorsNotSellable
        End Get
    End Property
    ''' <summary>
    ''' Handles both Shown and VisibleChanged, so the same refresh runs on the first display and on
    ''' every later return to visibility.
    ''' </summary>
    Private Sub frmAddisonDebtorsNotSellable_Shown_VisibleChanged(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged

        Dim ContinueFlag As Boolean = False

        If Not _HasShown Then
            ContinueFlag = True
            _HasShown = True
        Else
            ' After the first event the refresh runs only when the form becomes visible, so hiding
            ' it does nothing.
            ContinueFlag = Me.Visible
        End If

        If ContinueFlag Then

            SetDataBinding()
            ' Validate runs after binding, so the filter below applies to the view as validation
            ' leaves it.
            _AddisonDebtorsNotSellable.Validate()

            _FilterToggle = 1
            SetFilter()
            ' If no row has HasError True, Count drops to 0 and the filter is cleared, so the
            ' label reads "Alle Daten" instead of showing an empty grid.
            If Me._CurrentDataView.Count = 0 Then
                _FilterToggle = 0
                SetFilter()
            End If

            ' Every show starts with the detail columns hidden, whatever the user toggled before.
            _HideToggle = 1
            HideColumns()

        End If

    End Sub
    ''' <summary>
    ''' F5 runs the same action as the exclude-debtor button; that handler does not use its
    ''' arguments, so passing Nothing is enough.
    ''' </summary>
    Private Sub frmDBFDebtors_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = False
        If e.KeyCode = Keys.F5 Then
            e.Handled = True
            ToolStripButtonExcludeDebtor_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub ToolStripButtonExportToExcel_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExportToExcel.Click

        ' Export to Excel is blocked in ASP mode, and message 792 is shown instead.
        If Not _AddisonDebtorsNotSellable.Parent.Parent.Parent.GeneralSettings.ASPMode Then
            Try
                clsUniversal.DataGridViewToExcel(Me.DataGridview1, False)
            Catch ex As Exception
                ' Export errors do not close the form; the user sees the message and stack trace.
                _Messenger.Message(79).Show(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        Else
            _Messenger.Message(792).Show()
        End If

    End Sub
    Private Sub ToolStripButtonExcludeAll_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExcludeAll.Click

        Dim CountItems As Integer = 0

        ' Rows.Count reflects the active filter, so an empty filtered grid gives message 641 even
        ' when the unfiltered view still holds rows.
        If Me.DataGridview1.Rows.Count = 0 Then
            _Messenger.Message(641).Show()
        Else
            If _Messenger.Message(640).Show = MsgBoxResult.Yes Then
                ' The bulk move is done by the logic object after a Yes to message 640, and the
                ' count it returns is reported in message 643.
                CountItems = _AddisonDebtorsNotSellable.MoveNotSellAbleAddisonDebtorsToKnockOutList
                _Messenger.Message(643).Show(CountItems.ToString)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Moves the grid's current row to the knock-out list by its hidden ID.
    ''' </summary>
    Private Sub ToolStripButtonExcludeDebtor_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExcludeDebtor.Click

        If Me.DataGridview1.CurrentRow Is Nothing Then
            _Messenger.Message(642).Show()
        Else

            Dim DebtorID As Integer = -1
            ' The ID is parsed from the cell's text; if parsing fails, message 645 is shown and
            ' nothing is moved.
            If Integer.TryParse(Me.DataGridview1.CurrentRow.Cells("ID").Value.ToString, DebtorID) Then
                ' Account number and name are read before the move, so the confirmation names the
                ' row that was selected.
                Dim DebtorKtoNo As String = Me.DataGridview1.CurrentRow.Cells("KtoNr").Value.ToString
                Dim DebtorName As String = Me.DataGridview1.CurrentRow.Cells("Name1").Value.ToString

                _AddisonDebtorsNotSellable.MoveNotSellAbleAddisonDebtorToKnockOutList(DebtorID)
                _Messenger.Message(644).Show(DebtorKtoNo, DebtorName)

            Else
                _Messenger.Message(645).Show()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Switches the view to rows with errors only.
    ''' </summary>
    Private Sub ToolStripButtonSetFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSetFilter.Click
        _FilterToggle = 1
        SetFilter()
    End Sub
    ''' <summary>
    ''' Switches the view back to all rows.
    ''' </summary>
    Private Sub ToolStripButtonRemoveFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemoveFilter.Click
        _FilterToggle = 0
        SetFilter()
    End Sub
    ''' <summary>
    ''' Flips between showing and hiding the detail columns on each click.
    ''' </summary>
    Private Sub ToolStripButtonHideColumns_Click(sender As Object, e As EventArgs) Handles ToolStripButtonHideColumns.Click
        If _HideToggle = 0 Then
            _HideToggle = 1
        Else
            _HideToggle = 0
        End If

        HideColumns()

    End Sub
    ''' <summary>
    ''' Only the listed detail columns change; KtoNr, Kurzbezeichnung and Description always stay
    ''' visible, and ID and HasError stay hidden.
    ''' </summary>
    Private Sub HideColumns()

        For Each SelectedColumnName As String In {"Langbezeichnung", "Name1", "Name2", "Land",
            "Strasse", "PLZ", "Ort", "USTID", "Kreditlimit", "Sortierschluessel"}

            If _HideToggle = 0 Then
                DataGridview1.Columns(SelectedColumnName).Visible = True
            Else
                DataGridview1.Columns(SelectedColumnName).Visible = False
            End If

        Next

    End Sub
    ''' <summary>
    ''' Turns _FilterToggle into a RowFilter expression and a matching toolbar label; it does
    ''' nothing while no view is bound.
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
