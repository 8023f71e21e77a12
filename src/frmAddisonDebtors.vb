''' <summary>
''' A borderless form hosted inside another container that lists the debtor rows of a
''' clsAddisonDebtors object in a read-only grid. The constructor stores that object and makes the
''' form a filling child control. Grid binding is deferred until the form is first shown or later
''' becomes visible again. SetDataBindings fetches AddisonDebtorsView only while no view is held or
''' the held one is empty, and rebuilds the columns only after such a fetch, so a populated grid
''' survives hide/show cycles untouched. LogicObject returns the object given to the constructor.
''' </summary>
Friend Class frmAddisonDebtors
    Private _AddisonDebtors As clsAddisonDebtors = Nothing
    Private _CurrentDataView As DataView = Nothing
    Private _HasShown As Boolean = False
    Private _GridInitialized As Boolean = False

    Friend Sub New(ByVal AddisonDebtors As clsAddisonDebtors)

        InitializeComponent()
        ' TopLevel must be False before the form can be added to another control's Controls
        ' collection; Dock Fill and no border make it occupy the whole host.
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me._AddisonDebtors = AddisonDebtors
    End Sub

    Private Sub SetDataBindings()

        ' A view is fetched when none is held or the held one has zero rows, and the grid is then
        ' rebuilt; a held view with, say, 3 rows is kept as is, and the grid is not touched again.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _AddisonDebtors.AddisonDebtorsView
            _GridInitialized = False
        End If

        If _GridInitialized = False Then

            With DataGridview1
                ' The source is detached first because clearing the rows of a bound grid throws;
                ' rebinding then regenerates the columns from the view's schema.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = _CurrentDataView
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False

                ' Die ID-Spalte ausblenden
                DataGridview1.Columns("ID").Visible = False

                ' Every column name looked up here must exist in the view, since a missing name
                ' yields Nothing and the With block fails on first access.
                With DataGridview1.Columns("KtoNr")
                    ' vbCrLf splits the header into two lines, which AutoResizeColumns below takes
                    ' into account.
                    .HeaderText = "Debitor" & vbCrLf & "Konto-Nr."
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
                    .HeaderText = "Sortier-" & vbCrLf & "schlüssel"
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

                ' Sizing runs after all headers are set so the widths match the final header texts
                ' and the cell contents.
                .AutoResizeColumns()
            End With

            ' Set only after a complete build, so a later call skips rebuilding while the same
            ' non-empty view is held.
            _GridInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' VisibleChanged fires on both hiding and showing, and Shown fires once. The first event of
    ''' either kind always binds; afterwards only a change to visible does. A repeated call while a
    ''' populated view is bound leaves the grid as is.
    ''' </summary>
    Private Sub frmDatevDebtors_Shown_Or_VisibleChanged(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged

        Dim DoInitialize As Boolean = False
        If Me._HasShown = False Then
            DoInitialize = True
            Me._HasShown = True
        Else
            DoInitialize = Me.Visible
        End If

        If DoInitialize Then
            SetDataBindings()
        End If
    End Sub

    ''' <summary>
    ''' Gives callers the same clsAddisonDebtors instance that feeds the grid.
    ''' </summary>
    Friend ReadOnly Property LogicObject As clsAddisonDebtors
        Get
            Return Me._AddisonDebtors
        End Get
    End Property
End Class
