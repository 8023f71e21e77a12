' Shows a debtor DataView from a clsSELVEVELDebtors logic object in a borderless grid form that
' docks into a host container, and passes grid edits back to that object for validation. The
' constructor stores the logic object and reaches the session and Messenger through its Parent
' chain. Each time the form becomes visible it binds and validates the data, and on the first
' showing it also applies the default filter. Toolbar handlers call the logic object for export,
' knock-out list, copy, obligo and reset actions. The _DoGridValidateEvents gate turns the grid
' validation handlers off while code changes data. _CurrentCellChanged and _CurrentRowChanged
' carry state from CellValidating to CellValidated to RowValidating, in that order.
Option Explicit On
Option Strict On

Imports dekodiUniversal

''' <summary>
''' Is not a top-level window: the constructor makes it a child control that fills whatever
''' container it is placed in.
''' </summary>
Friend Class frmSELVEVELDebtors

#Region "class properties etc"

    ''' <summary>
    ''' Supplies the bound view and does all validation, export and list operations for the grid.
    ''' </summary>
    Private _SELVEVELDebtors As clsSELVEVELDebtors = Nothing
    ''' <summary>
    ''' Set once in the constructor as the logic object's Parent.Parent and never reassigned.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As Messenger = Nothing

    ''' <summary>
    ''' The view the grid is bound to. SetDataBindings replaces it with the logic object's
    ''' SELVEVELDebtorsView when it is Nothing or has no rows.
    ''' </summary>
    Private _CurrentDataView As DataView = Nothing
    ''' <summary>
    ''' 0 shows all debtors and 1 shows only the not yet exported ones. SetFilter reads it and the
    ''' toolbar buttons set it.
    ''' </summary>
    Private _FilterToggle As Integer = 0
    ''' <summary>
    ''' 0 shows the five optional columns in HideColumns; any other value hides them.
    ''' </summary>
    Private _HideToggle As Integer = 0
    ''' <summary>
    ''' Stays False until the first visible binding finishes, so the default filter and column
    ''' hiding run only once.
    ''' </summary>
    Private _HasShown As Boolean = False
    ''' <summary>
    ''' True once the columns are configured. Replacing the view clears it, which forces a full
    ''' rebuild of the columns.
    ''' </summary>
    Private _GridInitialized As Boolean = False
    ''' <summary>
    ''' Gate for the grid validation handlers. It starts False so grid events raised during
    ''' construction and binding are ignored, and it is cleared around programmatic data changes.
    ''' </summary>
    Private _DoGridValidateEvents As Boolean = False
    ''' <summary>
    ''' Set by CellValidating only when the cell being left was dirty, editable and visible.
    ''' CellValidated reads it, and row validation clears it.
    ''' </summary>
    Private _CurrentCellChanged As Boolean = False
    ''' <summary>
    ''' Set by CellValidated after a commit. RowValidating runs row validation only when this is
    ''' True.
    ''' </summary>
    Private _CurrentRowChanged As Boolean = False

#End Region

#Region "Initialization etc"

    ''' <summary>
    ''' Needs a logic object whose Parent chain is at least three levels deep: Parent.Parent gives
    ''' the session and the next Parent gives the Messenger.
    ''' </summary>
    Friend Sub New(ByVal LogicObject As clsSELVEVELDebtors)
        MyBase.New()

        '-- Aufruf ist notwendig für den Windows Form-Designer
        InitializeComponent()

        ' TopLevel must be False before the form can be added to another control's Controls
        ' collection.
        Me.TopLevel = False
        Me.Dock = DockStyle.Fill
        Me.FormBorderStyle = FormBorderStyle.None
        Me.KeyPreview = True    'notwendig, um die Formular-Verarbeitung von Tastenereignissen zu aktivieren bzw. abzufangen

        _SELVEVELDebtors = LogicObject
        _Session = _SELVEVELDebtors.Parent.Parent
        _Messenger = _SELVEVELDebtors.Parent.Parent.Parent.Messenger

    End Sub

    ''' <summary>
    ''' Rebuilds the columns only when needed. On the first call the view is Nothing, so it is
    ''' fetched and the grid is built. Later calls with a non-empty view do nothing. A view whose
    ''' Count dropped to 0 is fetched again and the grid is rebuilt.
    ''' </summary>
    Private Sub SetDataBindings()
        'MULTI DATAVIEWS: SetDatabindings to be called from
        'Shown or Validated Events and with a defined _CurrentDataView

        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _SELVEVELDebtors.SELVEVELDebtorsView
            _GridInitialized = False
        End If

        If _GridInitialized = False Then
            With DataGridview1
                ' A bound grid does not allow Rows.Clear, so the grid is unbound first. Assigning
                ' DataSource again auto-generates one column per view column.
                .DataSource = Nothing
                .Rows.Clear()
                .Columns.Clear()

                .DataSource = _CurrentDataView

                '-- grundlegendes Einstellungen
                .ShowRowErrors = True

                .RowTemplate.MinimumHeight = 25

                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False

                .DataSource = _CurrentDataView

                '-- Spalten manuell bestimmen
                DataGridview1.Columns("ID").Visible = False

                Dim col As DataGridViewColumn = Nothing

                ' Each name looked up here must exist in the view: the collection's string indexer
                ' returns Nothing for an unknown name, and the property access after it would then
                ' fail.
                col = DataGridview1.Columns("KtoNr")
                ' The embedded NewLine splits the header text over two lines.
                col.HeaderText = "Debitor" & ControlChars.NewLine & "Konto-Nr."
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                col.ReadOnly = True

                col = DataGridview1.Columns("SELVEVELObligoNr")
                col.HeaderText = "Debitor" & ControlChars.NewLine & "Obligo-Nr."
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                ' The obligo number is one of the few columns users may edit. CellValidating skips
                ' read-only cells, so only editable columns reach the logic object's Validate.
                col.ReadOnly = False

                col = .Columns("Name")
                col.HeaderText = "Name"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                col = .Columns("Name2")
                col.HeaderText = "Name 2"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                col = .Columns("Strasse")
                col.HeaderText = "Strasse"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                col = .Columns("PLZ")
                col.HeaderText = "PLZ"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                col = .Columns("Ort")
                col.HeaderText = "Ort"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                col = .Columns("UStIdentNo")
                col.HeaderText = "USt.-Ident.-Nr."
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                ' Factoring type 0 hides NettoTage, and 1 shows it. In the type 1 case the column
                ' is editable only when BookkeepingSystemID is 1. Any other type value leaves the
                ' column as it was generated.
                Select Case _SELVEVELDebtors.Parent.Parent.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID
                    Case 0
                        With .Columns("NettoTage")
                            .Visible = False
                            .ReadOnly = True
                        End With
                    Case 1
                        With .Columns("NettoTage")
                            .HeaderText = "Zahlungsziel" & ControlChars.NewLine & "Tage netto"
                            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            .ReadOnly = True
                            If _SELVEVELDebtors.Parent.Parent.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then
                                .ReadOnly = False
                            End If
                        End With
                End Select

                col = .Columns("Land")
                col.HeaderText = "Land"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                ' No ReadOnly is set for LimitWunsch, LimitUeberwachung or Reworked, so they keep
                ' the editability of the generated column.
                col = .Columns("LimitWunsch")
                col.HeaderText = "Limitwunsch " & ControlChars.NewLine & "in Währung"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                col = .Columns("LimitUeberwachung")
                col.HeaderText = "zu überwachendes Limit" & ControlChars.NewLine & "in Währung"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                col = .Columns("LastExportDate")
                col.HeaderText = "Letztmals" & ControlChars.NewLine & "übermittelt am"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                col.ReadOnly = True

                col = .Columns("IsToDelete")
                col.HeaderText = "Bei SELVEVEL" & ControlChars.NewLine & "löschen"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.ReadOnly = False

                col = .Columns("Description")
                col.HeaderText = "Beschreibung"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                col.ReadOnly = True

                col = .Columns("Reworked")
                col.HeaderText = "Bearbeitet"
                col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                With DataGridview1
                    ' The change-tracking flag columns stay bound but hidden from the user.
                    .Columns("IsNew").Visible = False
                    .Columns("IsChanged").Visible = False
                    .Columns("SELVEVELObligoNrChanged").Visible = False
                    .Columns("NameChanged").Visible = False
                    .Columns("Name2Changed").Visible = False
                    .Columns("StrasseChanged").Visible = False
                    .Columns("OrtChanged").Visible = False
                    .Columns("PLZChanged").Visible = False
                    .Columns("LandChanged").Visible = False
                    .Columns("UstIdentNoChanged").Visible = False
                    .Columns("NettoTageChanged").Visible = False
                    .Columns("LimitWunschChanged").Visible = False
                    .Columns("KtoNrChanged").Visible = False

                    ' Helper column that SetFilter uses to pin the rows of the not-exported view.
                    .Columns("KeepInView").Visible = False

                End With

                ' Sizing runs before HideColumns, so widths are computed with every column
                ' visible.
                .AutoResizeColumns()
                .AutoResizeRows()

                ' On the first build _HideToggle is still 0, so nothing is hidden yet. The first
                ' VisibleChanged pass sets it to 1 afterwards.
                HideColumns()

                _GridInitialized = True
            End With
        End If
    End Sub

    ''' <summary>
    ''' Gives the host access to the logic object passed to the constructor.
    ''' </summary>
    Friend ReadOnly Property LogicObject As clsSELVEVELDebtors
        Get
            Return _SELVEVELDebtors
        End Get
    End Property

    ''' <summary>
    ''' Handles VisibleChanged only. Before the first showing it always binds; after that it binds
    ''' only when the form becomes visible. When the form is hidden it turns off column-change
    ''' surveillance in the logic object and turns off grid validation, so background changes do not
    ''' raise grid handlers.
    ''' </summary>
    Private Sub frmDBFDebtors_Shown_Or_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged

        Dim DoSetDataBindings As Boolean = False
        If _HasShown = False Then
            DoSetDataBindings = True
        Else
            DoSetDataBindings = Me.Visible
        End If

        If DoSetDataBindings Then
            ' The gate stays closed during binding, list validation and filtering, so the changes
            ' these make do not run the cell and row handlers.
            _DoGridValidateEvents = False

            SetDataBindings()
            ' Validates the whole list at Edit level before the user can edit, so the grid's row
            ' error display has current results.
            _SELVEVELDebtors.Validate(clsSELVEVELBase.ValdiationLevels.Edit)
            If _HasShown = False Then
                _FilterToggle = 1
                SetFilter()
                ' Example: if every debtor already has an export date, filter 1 leaves 0 rows, so
                ' the view falls back to all debtors instead of showing an empty grid.
                If _CurrentDataView.Count = 0 Then
                    _FilterToggle = 0
                    SetFilter()
                End If
                _HideToggle = 1
                HideColumns()
            End If
            ' Column-change surveillance is turned on only after binding and filtering are
            ' finished.
            _SELVEVELDebtors.SurveillanceColumnChanges = True

            _DoGridValidateEvents = True
            _HasShown = True
        Else
            _SELVEVELDebtors.SurveillanceColumnChanges = False
            _DoGridValidateEvents = False
        End If

    End Sub

    ''' <summary>
    ''' KeyPreview lets the form see keys before the grid does. F5 runs the exclude-current-debtor
    ''' handler, which ignores its sender and e arguments, and marks the key handled.
    ''' </summary>
    Private Sub frmDBFDebtors_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        e.Handled = False
        If e.KeyCode = Keys.F5 Then
            e.Handled = True
            ToolStripButtonExcludeDebtor_Click(Nothing, Nothing)
        End If


    End Sub

#End Region

#Region "Daten exportieren etc"

    ''' <summary>
    ''' Runs a chain of checks, and any one of them can clear GoOn: mandate settings valid at Export
    ''' level, debtors exist to export, confirmation when unworked debtors exist, the list passes
    ''' Edit validation, and confirmation when unworked not-sellable debtors exist. A MessageID of
    ''' -1 counts as passed. If all checks pass it writes the debtors, re-transforms the open items,
    ''' and reports the result.
    ''' </summary>
    Private Sub ToolStripButtonExportDebtorsCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonExportDebtorsCSV.Click

        Dim GoOn As Boolean = True

        DataGridview1.AcceptChanges()

        If _Session.MandateSettings.Validate(clsSELVEVELBase.ValdiationLevels.Export).MessageID <> -1 Then
            _Messenger.Message(778).Show()
            GoOn = False
        End If

        ' With nothing to export, the message shown depends on whether unworked debtors are what
        ' is holding the export back.
        If GoOn = True AndAlso _SELVEVELDebtors.HasDebtorsToExport() = False Then
            GoOn = False
            If _SELVEVELDebtors.HasUnWorkedDebtors Then
                _Messenger.Message(664).Show()
            Else
                _Messenger.Message(84).Show()
            End If
        End If

        If GoOn = True AndAlso _SELVEVELDebtors.HasUnWorkedDebtors Then

            ' Any answer other than Yes cancels the export.
            If _Messenger.Message(82).Show <> MsgBoxResult.Yes Then
                GoOn = False
            End If
        End If

        If GoOn = True AndAlso _SELVEVELDebtors.Validate(clsSELVEVELBase.ValdiationLevels.Edit).MessageID <> -1 Then
            GoOn = False
            _Messenger.Message(663).Show()
        End If
        If GoOn = True Then
            Dim HasUnSellableDebtors As Boolean = False
            ' BookkeepingSystemID 0 checks the session's Datev not-sellable list and 1 checks the
            ' Addison list. Any other value leaves the flag False, so the export goes ahead
            ' without asking.
            Select Case _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID
                Case 0
                    HasUnSellableDebtors = _Session.Datev.DatevDebtorsNotSellable.HasUnworkedNotSellableDebtors
                Case 1
                    HasUnSellableDebtors = _Session.Addison.AddisonDebtorsNotSellable.HasUnworkedNotSellableDebtors

            End Select
            If HasUnSellableDebtors = True Then
                GoOn = False
                ' The export continues only if the user answers Yes.
                If _Messenger.Message(717).Show = MsgBoxResult.Yes Then
                    GoOn = True
                End If
            End If
        End If

        If GoOn = True Then
            Try
                ' Clearing the current cell ends any open edit before WriteDebtorsMain reads the
                ' data.
                Me.DataGridview1.CurrentCell = Nothing

                _SELVEVELDebtors.WriteDebtorsMain()

                ' The transform data is cleared first, then rebuilt by the transformer for the
                ' active bookkeeping system. A value other than 0 or 1 runs neither transformer.
                _Session.Clear(clsSELVEVELBase.ClearLevels.TransformOPsOnly)
                If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then
                    _Session.Datev.DatevTransformer.TransformOPs()
                End If
                If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then
                    _Session.Addison.AddisonTransformer.TransformOPs()
                End If

                _Messenger.Message(86).Show(_Session.MandateSettings.MandateSettingsRow.LastExportDebtorFileName)

                Dim DlgStatus As New dlgDataStatus(_Session, "Debitoren wurden exportiert und die offenen Posten erneut eingelesen.")
                DlgStatus.ShowDialog()
                DlgStatus.Close()
                DlgStatus.Dispose()
            Catch ex As Exception
                ' Any exception from writing, clearing or transforming is shown with its stack
                ' trace. Nothing here undoes steps that already finished.
                _Messenger.Message(80).Show(ex.Message & ControlChars.NewLine & ex.StackTrace)
            End Try
        End If
    End Sub

    Private Sub ToolStripButtonExportDebtorsExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonExportDebtorsExcel.Click
        ' Excel export runs only when ASPMode is False; otherwise only a message is shown.
        If _SELVEVELDebtors.Parent.Parent.Parent.GeneralSettings.ASPMode = False Then
            Try
                clsUniversal.DataGridViewToExcel(DataGridview1, True)
                _Messenger.Message(85).Show()
            Catch ex As Exception
                _Messenger.Message(79).Show(ex.Message & ControlChars.NewLine & ex.StackTrace)
            End Try
        Else
            _Messenger.Message(792).Show()
        End If
    End Sub


    Private Sub ToolStripButtonResetExportDates_Click(sender As Object, e As EventArgs) Handles ToolStripButtonResetExportDates.Click
        ' The export dates are reset only after the user confirms.
        If _Messenger.Message(81).Show = MsgBoxResult.Yes Then
            _SELVEVELDebtors.ResetLastExportDate()
        End If
    End Sub

#End Region

#Region "Debitoren Ausschlussliste etc"

    ''' <summary>
    ''' The empty check counts grid rows, which are the rows left by the current filter. The move
    ''' itself goes through the session's SELVEVELDebtors object and returns the number of debtors
    ''' added, which is then shown.
    ''' </summary>
    Private Sub ToolStripButtonExcludeAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonExcludeAll.Click
        If DataGridview1.Rows.Count = 0 Then
            _Messenger.Message(641).Show()
            Exit Sub
        End If

        If _Messenger.Message(640).Show = MsgBoxResult.Yes Then
            Dim AddedCount As Integer = 0

            AddedCount = _Session.SELVEVEL.SELVEVELDebtors.MoveSELVEVELDebtorsToKnockOutList()

            _Messenger.Message(643).Show(AddedCount.ToString)
        End If


    End Sub

    ''' <summary>
    ''' Needs a current row, whose ID cell must parse as an integer. KtoNr and Name are read before
    ''' the move so the message can still show them.
    ''' </summary>
    Private Sub ToolStripButtonExcludeDebtor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonExcludeDebtor.Click
        If DataGridview1.CurrentRow Is Nothing Then
            _Messenger.Message(642).Show()
            Exit Sub
        End If

        Dim ID As Integer = -1

        ' A DBNull ID converts to an empty string, TryParse then fails, and the failure message is
        ' shown instead.
        If Int32.TryParse(DataGridview1.CurrentRow.Cells("ID").Value.ToString, ID) Then
            Dim KtoNr As String = DataGridview1.CurrentRow.Cells("KtoNr").Value.ToString
            Dim Name As String = DataGridview1.CurrentRow.Cells("Name").Value.ToString

            _SELVEVELDebtors.MoveSELVEVELDebtorToKnockOutList(ID)
            _Messenger.Message(644).Show(KtoNr, Name)
        Else
            _Messenger.Message(645).Show()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Needs more than one row in tabSELVEVELObligos and a current grid row; otherwise a message is
    ''' shown and nothing happens.
    ''' </summary>
    Private Sub ToolStripButtonCopyDebtor_Click(sender As Object, e As EventArgs) Handles ToolStripButtonCopyDebtor.Click
        Dim GoOn As Boolean = True
        If _Session.DataSet.tabSELVEVELObligos.Rows.Count <= 1 Then
            _Messenger.Message(656).Show()
            GoOn = False
        End If

        If GoOn AndAlso DataGridview1.CurrentRow Is Nothing Then
            _Messenger.Message(657).Show()
            GoOn = False
        End If

        If GoOn Then
            Dim DebtorID As Integer = CType(Me.DataGridview1.CurrentRow.Cells("ID").Value, Integer)
            Dim SourceObligoNr As Integer = CType(Me.DataGridview1.CurrentRow.Cells("SELVEVELObligoNr").Value, Integer)
            Dim DlgCopy As New dlgCopyDebtor(_Session, DebtorID, SourceObligoNr)

            If DlgCopy.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' After CopyDebtor returns the new ID, the loop makes the matching grid row
                ' current. Example: if the active filter excludes the new row, no row matches and
                ' the current cell stays unchanged.
                Dim NewSELVEVELDebtorID As Integer = _SELVEVELDebtors.CopyDebtor(DebtorID, DlgCopy.DestObligoNr)
                For Each Row As DataGridViewRow In DataGridview1.Rows
                    If Convert.ToInt32(Row.Cells("ID").Value) = NewSELVEVELDebtorID Then
                        Me.DataGridview1.CurrentCell = Row.Cells(DataGridview1.FirstDisplayedScrollingColumnIndex)
                        Exit For
                    End If
                Next
            End If
            ' The dialog is closed and disposed whether the user confirmed or cancelled.
            DlgCopy.Close()
            DlgCopy.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Sets one obligo number on all debtors after a second confirmation that shows the chosen
    ''' number.
    ''' </summary>
    Private Sub ToolStripButtonSetObligoNo_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSetObligoNo.Click
        Dim DlgSetObligoNo As New dlgSetDebtorsObligo(_Session)

        If DlgSetObligoNo.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If _Messenger.Message(660).Show(DlgSetObligoNo.DestObligoNr.ToString) = MsgBoxResult.Yes Then
                ' The gate is closed during the bulk update so per-cell and per-row validation do
                ' not fire for each programmatic change.
                _DoGridValidateEvents = False
                _SELVEVELDebtors.SetObligoNrToAllSELVEVELDebtors(DlgSetObligoNo.DestObligoNr)
                _DoGridValidateEvents = True
                _Messenger.Message(659).Show(DlgSetObligoNo.DestObligoNr.ToString)
            End If
        End If
        DlgSetObligoNo.Close()
        DlgSetObligoNo.Dispose()
    End Sub

    ''' <summary>
    ''' CancelEdit discards any open edit, so the row is removed without its pending value being
    ''' validated. Removing a row from a DataView-bound grid deletes the underlying row view. Any
    ''' exception, for example when there is no current row, is ignored, and the gate is reopened
    ''' either way.
    ''' </summary>
    Private Sub ToolStripButtonDeleteDebtor_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDeleteDebtor.Click
        Dim RowIndex As Integer = -1
        _DoGridValidateEvents = False
        Try
            Me.DataGridview1.CancelEdit()
            RowIndex = DataGridview1.CurrentRow.Index
            If Me.DataGridview1.CurrentRow.Index = RowIndex Then
                Me.DataGridview1.Rows.Remove(Me.DataGridview1.CurrentRow)
            End If
        Catch ex As Exception

        End Try
        _DoGridValidateEvents = True
    End Sub

    Private Sub ToolStripButtonRemoveFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemoveFilter.Click
        _FilterToggle = 0
        SetFilter()
    End Sub

    Private Sub ToolStripButtonSetFilter_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSetFilter.Click
        _FilterToggle = 1
        SetFilter()
    End Sub

    ''' <summary>
    ''' Flips _HideToggle between 0 and 1 and then applies the new state.
    ''' </summary>
    Private Sub ToolStripButtonHideColumns_Click(sender As Object, e As EventArgs) Handles ToolStripButtonHideColumns.Click
        If _HideToggle = 0 Then
            _HideToggle = 1
        Else
            _HideToggle = 0
        End If
        HideColumns()
    End Sub

    Private Sub ToolStripButtonSetAllReworked_Click(sender As Object, e As EventArgs) Handles ToolStripButtonSetAllReworked.Click
        _SELVEVELDebtors.SetAllReworked()
    End Sub

    ''' <summary>
    ''' Only these five columns are ever toggled. Each one must exist in the bound view.
    ''' </summary>
    Private Sub HideColumns()
        For Each ColName As String In {"Name2", "Strasse", "PLZ", "UStIdentNo", "Land"}
            If _HideToggle = 0 Then
                Me.DataGridview1.Columns(ColName).Visible = True
            Else
                Me.DataGridview1.Columns(ColName).Visible = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears the filter first so KeepInView is reset on every row, not just on the rows shown
    ''' before. Filter 1 keeps rows whose LastExportDate equals the default Date, marks them with
    ''' KeepInView, then filters on KeepInView. Rows chosen this way stay visible even if the user
    ''' edits their LastExportDate while they are shown.
    ''' </summary>
    Private Sub SetFilter()
        If _CurrentDataView IsNot Nothing Then
            _DoGridValidateEvents = False
            Me.DataGridview1.SuspendLayout()
            _CurrentDataView.RowFilter = ""
            For Each RowView As DataRowView In _CurrentDataView
                CType(RowView.Row, dtsSELVEVELSession.tabSELVEVELDebtorsRow).KeepInView = False
            Next


            Select Case _FilterToggle
                Case 0
                    ToolStripLabelFilter.Text = "Ansicht: Alle Debitoren"
                    _CurrentDataView.RowFilter = ""
                    _CurrentDataView.Sort = "KtoNr"
                Case 1
                    Dim NullDate As New Date
                    ToolStripLabelFilter.Text = "Ansicht: Fehlerhafte od.nachzubearbeitende und noch nicht exportierte Debitoren"

                    ' Builds the filter literal for the default Date with the imported SqlDate
                    ' helper.
                    _CurrentDataView.RowFilter = "LastExportDate=" & dekodiUniversal.DateTime.SqlDate(NullDate, False)

                    ' Changing KeepInView here does not change which rows pass the current
                    ' LastExportDate filter, so the loop can modify rows while it enumerates the
                    ' view. AcceptChanges keeps the marker from counting as a pending edit.
                    For Each RowView As DataRowView In _CurrentDataView
                        Dim DataRow As dtsSELVEVELSession.tabSELVEVELDebtorsRow = CType(RowView.Row, dtsSELVEVELSession.tabSELVEVELDebtorsRow)
                        With DataRow
                            .KeepInView = True
                            .AcceptChanges()
                        End With
                    Next
                    _CurrentDataView.RowFilter = "KeepInView=True"
                    _CurrentDataView.Sort = "KtoNr"
            End Select
        End If

        ' Layout is resumed and the validation gate reopened whether or not a view existed.
        Me.DataGridview1.ResumeLayout()
        _DoGridValidateEvents = True
    End Sub


#Region "DataGRI DView Validation"

    ''' <summary>
    ''' Proceeds only when the gate is open, the indices are valid, the row still exists, and
    ''' CellValidating flagged a dirty cell. It commits the edit to the data row, then refreshes
    ''' LastExportDate and Description. CellFormatting builds the LastExportDate text from Reworked,
    ''' so the cell must be redrawn after Reworked or IsToDelete changes.
    ''' </summary>
    Private Sub DataGridview1_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridview1.CellValidated
        Dim GoOn As Boolean = True

        If _DoGridValidateEvents = False Then
            GoOn = False
        End If

        If GoOn = True AndAlso (e.RowIndex < 0 Or e.ColumnIndex < 0) Then
            GoOn = False
        End If

        If GoOn = True Then
            Try
                ' The row indexer throws for a row that is no longer present, and that case is
                ' skipped.
                Dim X = Me.DataGridview1.Rows(e.RowIndex)
            Catch WX As Exception
                'may happen in cases when a cellvalueevent is raisd due to invalidation and the actual row is to be deleted
                GoOn = False
            End Try
        End If

        If GoOn AndAlso _CurrentCellChanged = False Then
            GoOn = False
        End If

        If GoOn = True Then
            Try
                DataGridview1.CommitEdit(DataGridViewDataErrorContexts.Commit)
                DataGridview1.CommitEdit(DataGridViewDataErrorContexts.CurrentCellChange)
                If Convert.ToBoolean(Me.DataGridview1.CurrentRow.Cells("Reworked").Value) = True Or Me.DataGridview1.CurrentCell.OwningColumn.Name = "IsToDelete" Then
                    Dim Cell = Me.DataGridview1.CurrentRow.Cells("LastExportDate")
                    Me.DataGridview1.UpdateCellValue(Cell.ColumnIndex, Cell.RowIndex)
                    Cell = Me.DataGridview1.CurrentRow.Cells("Description")
                    Me.DataGridview1.UpdateCellValue(Cell.ColumnIndex, Cell.RowIndex)
                End If

                ' Tells RowValidating that this row has committed changes to validate.
                _CurrentRowChanged = True

            Catch ex As Exception
                'may happen in cases when a cellvalueevent is raisd due to invalidation and the actual row is to be deleted
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the flag first so a value left over from an earlier cell is never reused. Hidden,
    ''' read-only and clean cells are skipped. The result of Validate is ignored and e.Cancel stays
    ''' False, so the user can always leave the cell.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridview1.CellValidating
        e.Cancel = False
        Dim GoOn As Boolean = True
        Dim TheCell As DataGridViewCell = Nothing

        _CurrentCellChanged = False

        If _DoGridValidateEvents = False Then
            GoOn = False
        End If

        If GoOn = True Then
            Try
                TheCell = Me.DataGridview1.Rows(e.RowIndex).Cells(e.ColumnIndex)
            Catch ex As Exception
            End Try
            If TheCell Is Nothing Then
                GoOn = False
            End If
        End If

        If GoOn = True AndAlso (TheCell.OwningColumn.Visible = False Or TheCell.ReadOnly = True) Then
            GoOn = False
        End If

        If GoOn = True Then
            If Me.DataGridview1.IsCurrentCellDirty Then
                _CurrentCellChanged = True
            Else
                GoOn = False
            End If
        End If

        If GoOn = True Then
            _SELVEVELDebtors.Validate(TheCell, True)
        End If

    End Sub

    ''' <summary>
    ''' Validates the row only if CellValidated committed a change in it. The gate is closed during
    ''' Validate so data changes made by validation do not re-enter these handlers. On an error that
    ''' names a field, the selection moves to that field's cell, but leaving the row is never
    ''' cancelled.
    ''' </summary>
    Private Sub DataGridView1_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DataGridview1.RowValidating
        e.Cancel = False
        Dim GoOn As Boolean = True
        Dim TheRow As DataGridViewRow = Nothing

        If _DoGridValidateEvents = False Then
            GoOn = False
        End If

        If GoOn AndAlso _CurrentRowChanged = False Then
            GoOn = False
        End If

        If GoOn Then
            Try
                TheRow = Me.DataGridview1.Rows(e.RowIndex)
            Catch ex As Exception
            End Try
            If TheRow Is Nothing Then
                GoOn = False
            End If
        End If

        If GoOn = True Then
            _DoGridValidateEvents = False
            Dim Result As clsSELVEVELBase.ValidateResult = _SELVEVELDebtors.Validate(TheRow, True)
            If Result.MessageID <> -1 And Result.InvalidFieldName <> "" Then
                If Me.DataGridview1.SelectedCells IsNot Nothing Then
                    For Each Cell As DataGridViewCell In Me.DataGridview1.SelectedCells
                        Cell.Selected = False
                    Next
                End If
                TheRow.Cells(Result.InvalidFieldName).Selected = True
            End If
            _DoGridValidateEvents = True
        End If

        ' Both flags are reset on every path, so the next row starts clean.
        _CurrentCellChanged = False
        _CurrentRowChanged = False


    End Sub

    ''' <summary>
    ''' Also resets the flags after RowValidating returned early, so no cell change carries over to
    ''' the next row.
    ''' </summary>
    Private Sub DataGridview1_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridview1.RowValidated
        _CurrentCellChanged = False
        _CurrentRowChanged = False
    End Sub

    ''' <summary>
    ''' Handling this event suppresses the grid's default error dialog when a value cannot be
    ''' converted.
    ''' </summary>
    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridview1.DataError
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Scrolling with the wheel while a cell is open first ends the edit, committing what EndEdit
    ''' accepts, and then discards anything still pending.
    ''' </summary>
    Private Sub DataGridView1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridview1.MouseWheel
        Me.DataGridview1.EndEdit()
        Me.DataGridview1.CancelEdit()
    End Sub

    ''' <summary>
    ''' Parses an empty LastExportDate entry to the default Date, the same "not exported" marker
    ''' that SetFilter and CellFormatting use. All other cells keep default parsing because
    ''' ParsingApplied stays False.
    ''' </summary>
    Private Sub DataGridView1_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles DataGridview1.CellParsing
        Dim GoOn As Boolean = True
        Dim CurrentCell As DataGridViewCell = Nothing
        e.ParsingApplied = False
        If e.RowIndex < 0 Then
            GoOn = False
        End If

        If e.ColumnIndex < 0 Then
            GoOn = False
        End If

        If GoOn = True Then
            Try
                CurrentCell = Me.DataGridview1.Rows(e.RowIndex).Cells(e.ColumnIndex)
            Catch ex As Exception
                CurrentCell = Nothing
                GoOn = False
            End Try
        End If

        If GoOn = True AndAlso CurrentCell Is Nothing Then
            GoOn = False
        End If

        If GoOn = True AndAlso CurrentCell.OwningColumn.Name = "LastExportDate" AndAlso CurrentCell.EditedFormattedValue.ToString.Trim.Length = 0 Then
            Dim NullDate As New Date
            e.Value = CType(NullDate, Object)
            e.ParsingApplied = True
        End If

    End Sub

    Private Sub DataGridView1_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridview1.CellFormatting
        Dim GoOn As Boolean = True
        Dim CurrentCell As DataGridViewCell = Nothing
        e.FormattingApplied = False
        If e.RowIndex < 0 Then
            GoOn = False
        End If

        If e.ColumnIndex < 0 Then
            GoOn = False
        End If

        If GoOn = True Then
            Try
                CurrentCell = Me.DataGridview1.Rows(e.RowIndex).Cells(e.ColumnIndex)
            Catch ex As Exception
                CurrentCell = Nothing
                GoOn = False
            End Try
        End If

        If GoOn = True AndAlso CurrentCell Is Nothing Then
            GoOn = False
        End If

        If GoOn = True AndAlso CurrentCell Is Nothing Then
            GoOn = False
        End If

        ' A default-Date export date is shown as text instead of a date. Example: with Reworked
        ' True the cell reads "wird exportiert", and with Reworked False it reads "muss erst
        ' bearbeitet werden". Any real date keeps normal formatting.
        If GoOn = True AndAlso CurrentCell.OwningColumn.Name = "LastExportDate" Then
            Dim NullDate As New Date
            If Convert.ToDateTime(CurrentCell.Value) = NullDate Then
                If Convert.ToBoolean(CurrentCell.OwningRow.Cells("Reworked").Value) Then
                    e.Value = "wird exportiert"
                Else
                    e.Value = "muss erst bearbeitet werden"
                End If

                e.FormattingApplied = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pressing Delete in LastExportDate writes the default Date, which marks the debtor as not
    ''' exported, so it then shows one of the status texts from CellFormatting.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridview1.KeyDown
        Dim GoOn As Boolean = True

        If Me.DataGridview1.CurrentCell Is Nothing Then
            GoOn = False
        End If

        If GoOn AndAlso Me.DataGridview1.CurrentCell.OwningColumn.Name = "LastExportDate" Then
            If e.KeyCode = Keys.Delete Then
                Dim NullDate As New Date
                Me.DataGridview1.CurrentCell.Value = NullDate
            End If

        End If

    End Sub

    ''' <summary>
    ''' Clicking a row header runs the grid's AcceptChanges helper, and any exception it raises is
    ''' ignored.
    ''' </summary>
    Private Sub DataGridview1_RowHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridview1.RowHeaderMouseClick
        Try
            Me.DataGridview1.AcceptChanges
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
