''' <summary>
''' Shows open receivables in a grid, either as its own window or embedded in a parent container. It
''' can be limited to one debtor and can preselect one invoice.
''' </summary>
Friend Class frmAddisonOPs
    ''' <summary>
    ''' A reference to the underlying data object
    ''' </summary>
    Private _AddisonOps As clsAddisonOPs = Nothing

    ''' <summary>
    ''' Holds the current data view
    ''' </summary>
    Private _CurrentDataView As DataView = Nothing

    ''' <summary>
    ''' If set > 0 the show only the stock for the debtor given
    ''' </summary>
    ''' <remarks></remarks>
    Private _Debtor As Int32 = 0

    ''' <summary>
    ''' If set a row with this invoice number will be selected
    ''' </summary>
    ''' <remarks></remarks>
    Private _RGNr As String = ""

    ''' <summary>
    ''' Set to true after shown
    ''' </summary>
    ''' <remarks></remarks>
    Private _HasShown As Boolean = False

    ''' <summary>
    ''' Set to True when grid has been initialized
    ''' </summary>
    ''' <remarks></remarks>
    Private _GridInitialized As Boolean = False


    ''' <summary>
    ''' If set to true, this is seen as a standalone application, and the form NOT casted as child of a parent control.
    ''' If set to false, this is seen as a control being called from another form, and the form casted as child of a parent control.
    ''' </summary>
    Private _Standalone As Boolean = False

    ''' <summary>
    ''' The form is used either standalone (if Standalone=true) or casted as a control/child of another form or container element
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal AddisonOPs As clsAddisonOPs, ByVal Standalone As Boolean, ByVal Debtor As Int32, ByVal RgNr As String)
        InitializeComponent()
        ' The form sees key presses before the grid does, so Escape can close it even while the
        ' grid has focus.
        Me.KeyPreview = True

        Me._AddisonOps = AddisonOPs
        Me._RGNr = RgNr
        Me._Debtor = Debtor
        Me._Standalone = Standalone

        ' An embedded form must not be top-level before it can be added to a parent's controls. It
        ' fills the parent and has no border of its own.
        If Not _Standalone Then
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

    Private Sub SetDataBindings()
        ' The view is rebuilt when there is none, or when a debtor filter is
        ' still pending. Because _Debtor is reset at the end, a later show keeps the current view.
        ' An empty debtor view stays in place on the next show.
        If _CurrentDataView Is Nothing OrElse _Debtor <> 0 Then
            'A new dataview is required to be destructed if Debtor changes
            If _Debtor = 0 Then
                _CurrentDataView = Me._AddisonOps.AddisonOPsView("", "")
            End If

            If _Debtor > 0 Then
                Me.Text = "Addison-OP-Anzeige Kto-Nr.: " & _Debtor.ToString.Trim
                ' Debtor 4711 gives the filter "OPKtoNr=4711" and the title "Addison-OP-Anzeige
                ' Kto-Nr.: 4711".
                _CurrentDataView = Me._AddisonOps.AddisonOPsView("OPKtoNr=" & _Debtor.ToString, "")
            End If

            'A new dataview and therefore the grid requires to be reinitialized
            _GridInitialized = False
        End If

        ' Columns are regenerated from the new view, so all header and format settings below must
        ' be applied again after each rebuild.
        If Not _GridInitialized Then
            With DataGridview1
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()
                .DataSource = Me._CurrentDataView
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False

                ' These column names must exist in the view returned by AddisonOPsView.
                With DataGridview1.Columns("ID")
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
                    ' Group and decimal separators follow the current culture. Under German
                    ' settings, 1234567.5 shows as "1.234.567,50".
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

                ' Every row belongs to the same debtor, which is already shown in the title.
                If _Debtor > 0 Then
                    'Remove the OPKtoNr from the view if selection by debtor
                    DataGridview1.Columns("OPKtoNr").Visible = False
                End If

                With DataGridview1
                    .ReadOnly = True
                    .AllowUserToAddRows = False
                    .AllowUserToDeleteRows = False
                    .AllowUserToOrderColumns = False
                    .AutoResizeColumns()
                End With

                _GridInitialized = True
            End With
        End If

        'Possibly set the specific record
        If Me.DataGridview1.DataSource IsNot Nothing AndAlso _RGNr.Trim.Length > 0 Then
            ' Matching is exact and case-sensitive against the untrimmed invoice number. Only the
            ' first matching row is selected.
            For Each Row As DataGridViewRow In Me.DataGridview1.Rows
                If Row.Cells("BelegNr").Value.ToString = _RGNr Then
                    'We've found it
                    DataGridview1.FirstDisplayedScrollingRowIndex = Row.Index
                    Row.Selected = True
                    Exit For
                End If
            Next
        End If

        'Cleanup initial values
        _RGNr = ""
        ' These are one-time start values. Later shows must neither refilter nor jump back to the
        ' invoice.
        _Debtor = 0
    End Sub


    Friend ReadOnly Property LogicObject() As clsAddisonOPs
        Get
            Return Me._AddisonOps
        End Get
    End Property


    ''' <summary>
    ''' Only a standalone window closes itself. An embedded form is left to its parent.
    ''' </summary>
    Private Sub frmAddisonOP_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Me._Standalone Then
            'At standalone mode allow to close using escape
            If e.KeyCode = Keys.Escape Then
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first of these events always binds. After that, binding happens only when the form
    ''' becomes visible, not when it is hidden.
    ''' </summary>
    Private Sub frmAddisonOP_Shown_Or_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown, Me.VisibleChanged
        Dim DoBind As Boolean = False

        If Not Me._HasShown Then
            DoBind = True
            Me._HasShown = True
        Else
            DoBind = Me.Visible
        End If

        If DoBind Then SetDataBindings()
    End Sub
End Class
