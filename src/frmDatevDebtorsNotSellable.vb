' Shows a list of debtors in a read-only grid inside a host container and lets the user move one
' debtor or all of them to a knock-out list. The rows come from the logic object's view. Each time
' the form is shown or becomes visible again, it binds the grid if needed, calls Validate on the
' logic object, filters to erroneous rows and hides the detail columns. _FilterToggle and
' _HideToggle hold the state that SetFilter and HideColumns read, so callers set the toggle before
' calling either one. All user feedback goes through numbered messages from the session's
' messenger.
Imports ixnoviaUniversal

Friend Class frmDatevDebtorsNotSellable
    Private _DatevDebtorsNotSellable As clsDatevDebtorsNotSellable = Nothing
    Private _Session As clsSELVEVELSession
    Private _Messenger As Messenger = Nothing
    Private _CurrentDataView As DataView = Nothing
    ''' <summary>
    ''' A value of 0 shows all rows and 1 shows only rows where HasError is True. SetFilter ignores
    ''' any other value.
    ''' </summary>
    Private _FilterToggle As Integer = 0
    ''' <summary>
    ''' A value of 1 hides the detail columns listed in HideColumns and 0 shows them. Any non-zero
    ''' value also hides them.
    ''' </summary>
    Private _HideToggle As Integer = 0
    ''' <summary>
    ''' Tells the first Shown event apart from later visibility changes. It is set only after the
    ''' first full refresh.
    ''' </summary>
    Private _HasShown As Boolean = False

    ''' <summary>
    ''' Guards the column setup in SetDatabindings so it runs once per bound view.
    ''' </summary>
    Private _GridInitialized As Boolean = False

    Friend Sub New(ByVal LogicObject As clsDatevDebtorsNotSellable)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' TopLevel False lets the form be embedded as a child control filling its host. KeyPreview
        ' lets the form's KeyDown see F5 before the focused grid does.
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = FormBorderStyle.None
        KeyPreview = True

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        _DatevDebtorsNotSellable = LogicObject

        ' The session is two Parent levels above the logic object, and the messenger sits one
        ' level above the session. The constructor needs that whole chain to be non-null.
        _Session = _DatevDebtorsNotSellable.Parent.Parent
        _Messenger = _Session.Parent.Messenger

    End Sub

    Private Sub SetDatabindings()

        ' The view is fetched again both when none is held and when it shows no rows. Fetching
        ' again also forces the grid to rebuild.
        If (_CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0) Then
            _CurrentDataView = _DatevDebtorsNotSellable.DatevDebtorsNotSellableView
            _GridInitialized = False
        End If

        If Not _GridInitialized Then

            With DirectCast(DataGridView1, DataGridView)

                ' The grid is detached before its rows and columns are cleared and then rebound to
                ' the view, which regenerates the columns. The column lookups by name below depend
                ' on the view containing every one of these column names.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ShowRowErrors = True
                .RowTemplate.MinimumHeight = 25
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                .ReadOnly = True

                'Standard
                DataGridView1.Columns("ID").Visible = False
                ' ID stays in the grid while hidden because the exclude handler reads the current
                ' row's ID cell.
                DataGridView1.Columns("HasError").Visible = False

                'Benötigt
                With DataGridView1.Columns("KtoNr")
                    ' vbCrLf splits the header text over several lines. Number-like columns are
                    ' right-aligned and text columns are left-aligned.
                    .HeaderText = "Debitor" & vbCrLf & "Konto-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridView1.Columns("Kurzbezeichnung")
                    .HeaderText = "Kurzbezeichnung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("Name")
                    .HeaderText = "Name"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("Strasse")
                    .HeaderText = "Strasse"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("PLZ")
                    .HeaderText = "PLZ"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("Ort")
                    .HeaderText = "Ort"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("KundenNr")
                    .HeaderText = "Kunden-Nr."
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With

                With DataGridView1.Columns("EGLand")
                    .HeaderText = "EG-Land"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("EGUStID")
                    .HeaderText = "EG-USt.-ID"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("NationalKZ")
                    .HeaderText = "Länderkennzeichen"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                With DataGridView1.Columns("AnsprechpKunde")
                    .HeaderText = "Ansprechpartner" & vbCrLf & "Kunde"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .ReadOnly = True
                End With

                With DataGridView1.Columns("DebFaelligTage")
                    .HeaderText = "Zahlungsziel" & vbCrLf & "netto" & vbCrLf & "Tage"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                With DataGridView1.Columns("Kreditlimit")
                    .HeaderText = "Kreditlimit"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .ReadOnly = True
                End With

                With DataGridView1.Columns("Description")
                    .HeaderText = "Fehlerbeschreibung"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End With

                ' Columns and rows are sized to their content once here. Because AutoSizeRowsMode
                ' is None, rows do not resize again later.
                DataGridView1.AutoResizeColumns()
                DataGridView1.AutoResizeRows()

                _GridInitialized = True

            End With


        End If

    End Sub

    ''' <summary>
    ''' Until the first refresh, every Shown or VisibleChanged event triggers a refresh. After that,
    ''' only a change to visible does, so hiding the form does not reload it. For example, a hide
    ''' followed by a show refreshes exactly once.
    ''' </summary>
    Private Sub frmDatevDebtorsNotSellable_Shown_Or_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown, Me.VisibleChanged

        Dim needsShowing As Boolean = False

        If (Not _HasShown) Then
            needsShowing = True
        Else
            needsShowing = Me.Visible
        End If

        If needsShowing Then

            SetDatabindings()

            ' Validate runs after binding and before filtering, so the HasError filter applies to
            ' the results just computed.
            _DatevDebtorsNotSellable.Validate()

            _FilterToggle = 1
            SetFilter()

            ' Filter zurücksetzen, wenn alle Daten eine Validierung bestehen.
            ' Sonst wäre die Ansicht leer, das schreckt ab.
            If _CurrentDataView.Count = 0 Then
                _FilterToggle = 0
                SetFilter()
            End If

            ' Every refresh hides the detail columns again, regardless of what the user toggled
            ' last time.
            _HideToggle = 1
            HideColumns()

            _HasShown = True

        End If

    End Sub

    Friend ReadOnly Property LogicObject As clsDatevDebtorsNotSellable
        Get
            Return _DatevDebtorsNotSellable
        End Get
    End Property

    ''' <summary>
    ''' F5 acts like the exclude-debtor button. Other keys are left unhandled.
    ''' </summary>
    Private Sub frmDBFDebtors_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = False

        If e.KeyCode = Keys.F5 Then
            e.Handled = True
            ToolStripButtonExcludeDebtor_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub ToolStripButtonExportToExcel_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExportToExcel.Click

        ' The session's parent settings decide this. In ASP mode, export is refused with message
        ' 792.
        If (Not _DatevDebtorsNotSellable.Parent.Parent.Parent.GeneralSettings.ASPMode) Then
            Try
                clsUniversal.DataGridViewToExcel(DataGridview1, False)
            Catch ex As Exception
                ' The exception message and stack trace are passed to message 79 for display.
                _Messenger.Message(79).Show(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        Else
            _Messenger.Message(792).Show()
        End If

    End Sub

    Private Sub ToolStripButtonExcludeAll_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExcludeAll.Click

        ' The grid's row count reflects the active filter. If the filter leaves no visible rows,
        ' the action stops here even if unfiltered rows exist.
        If DataGridview1.Rows.Count = 0 Then
            _Messenger.Message(641).Show()
            Return
        End If

        If _Messenger.Message(640).Show() = MsgBoxResult.Yes Then

            Dim ExcludeCount As Integer = 0

            ' The logic object is reached through the session here, not through the form's field.
            ' The number of moved debtors it returns is reported in message 643.
            ExcludeCount = _Session.Datev.DatevDebtorsNotSellable.MoveNotSellAbleDatevDebtorsToKnockOutList()

            _Messenger.Message(643).Show(ExcludeCount.ToString)

        End If
    End Sub

    Private Sub ToolStripButtonExcludeDebtor_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExcludeDebtor.Click

        Dim ID As Integer = -1

        If (IsNothing(DataGridview1.CurrentRow)) Then
            _Messenger.Message(642).Show()
            Return
        End If

        ' If the hidden ID cell does not parse as an integer, nothing is moved and message 645 is
        ' shown.
        If (Integer.TryParse(DataGridview1.CurrentRow.Cells("ID").Value.ToString, ID)) Then

            ' The account number and name are read before the move so the confirmation message 644
            ' can show them.
            Dim Ctry As String = DataGridview1.CurrentRow.Cells("KtoNr").Value.ToString
            Dim Name As String = DataGridview1.CurrentRow.Cells("Name").Value.ToString

            _Session.Datev.DatevDebtorsNotSellable.MoveNotSellAbleDatevDebtorToKnockOutList(ID)

            _Messenger.Message(644).Show(Ctry, Name)

        Else
            _Messenger.Message(645).Show()
        End If

    End Sub

    ''' <summary>
    ''' The filter buttons set the toggle first, because SetFilter only reads it.
    ''' </summary>
    Private Sub ToolStripButtonSetFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSetFilter.Click
        _FilterToggle = 1
        SetFilter()
    End Sub
    Private Sub ToolStripButtonRemoveFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemoveFilter.Click
        _FilterToggle = 0
        SetFilter()
    End Sub
    ''' <summary>
    ''' Switches between 0 and 1, so each click reverses the visibility of the detail columns.
    ''' </summary>
    Private Sub ToolStripButtonHideColumns_Click(sender As Object, e As EventArgs) Handles ToolStripButtonHideColumns.Click

        If (_HideToggle = 0) Then
            _HideToggle = 1
        Else
            _HideToggle = 0
        End If

        HideColumns()

    End Sub

    Private Sub HideColumns()

        ' These nine columns are the detail columns. KtoNr, Kurzbezeichnung, Name, Ort and
        ' Description stay visible. Each name must exist in the grid, so SetDatabindings has to
        ' have run first.
        Dim ColumnsHidden() As String = {"Strasse", "PLZ", "KundenNr", "EGLand", "EGUStID", "NationalKZ", "AnsprechpKunde", "DebFaelligTage", "Kreditlimit"}

        For Each Col As String In ColumnsHidden

            If _HideToggle = 0 Then
                DataGridview1.Columns(Col).Visible = True
            Else
                DataGridview1.Columns(Col).Visible = False
            End If

        Next

    End Sub

    ''' <summary>
    ''' Does nothing while no view is bound. Values of _FilterToggle other than 0 or 1 leave the
    ''' current filter and label unchanged.
    ''' </summary>
    Private Sub SetFilter()
        If _CurrentDataView IsNot Nothing Then
            Select Case _FilterToggle
                Case 0
                    _CurrentDataView.RowFilter = ""
                    ToolStripLabelFilter.Text = "  Ansicht: Alle Daten"
                Case 1
                    ' A DataView row-filter expression. It keeps only rows whose HasError column
                    ' is True, and the label text changes to match.
                    _CurrentDataView.RowFilter = "HasError=True"
                    ToolStripLabelFilter.Text = "  Ansicht: Nur fehlerhafte Daten."
            End Select
        End If
    End Sub

End Class
