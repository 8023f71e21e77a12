Imports ixnoviaUniversal

''' <summary>
''' Page of the OP balance headers (OP-Ausgleichsdaten). Every OP export of the comfort factoring
''' writes one header; for the chosen header the OP balance is written as DATEV booking files
''' into the OP balance folder.
''' </summary>
Friend Class frmDFBOPExportBalanceHeaders

    Friend Sub New(ByVal DFBOPExportBalanceHeaders As clsDFBOPExportBalanceHeaders)
        InitializeComponent()
        TopLevel = False
        Dock = DockStyle.Fill
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _DFBOPExportBalanceHeaders = DFBOPExportBalanceHeaders
        _Session = _DFBOPExportBalanceHeaders.Parent.Parent
        _Messenger = _Session.Parent.Messenger
    End Sub

    Private _DFBOPExportBalanceHeaders As clsDFBOPExportBalanceHeaders = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As Messenger = Nothing

#Region "Bindings"
    Private Sub SetDatabindings()
        ' A missing or empty view forces a rebind and a full rebuild of the columns.
        If _CurrentDataView Is Nothing OrElse _CurrentDataView.Count <= 0 Then
            _CurrentDataView = _DFBOPExportBalanceHeaders.DFBOPExportBalanceHeadersView
            ' The latest export comes first.
            _CurrentDataView.Sort = "SELVEVELExportDate DESC"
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
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .Columns("OPExportBalanceHeaderID").Visible = False
                With .Columns("SELVEVELExportDate")
                    .HeaderText = "OP-Export" & vbCrLf & "an SELVEVEL am"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With .Columns("OPExportBalanceDate")
                    .HeaderText = "OP-Ausgleich" & vbCrLf & "exportiert am"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End With
                With .Columns("OpExportBalanceValueDate")
                    .HeaderText = "Valuta-" & vbCrLf & "Datum"
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .DefaultCellStyle.Format = "dd.MM.yyyy"
                End With
                .AutoResizeColumns()
            End With
            _GridInitialized = True
        End If
    End Sub

    Private _CurrentDataView As DataView = Nothing

#End Region

#Region "Private variables"
    Private _GridInitialized As Boolean = False
    Private _HasShown As Boolean = False
#End Region

#Region "Properties"

    Friend ReadOnly Property LogicObject As clsDFBOPExportBalanceHeaders
        Get
            Return _DFBOPExportBalanceHeaders
        End Get
    End Property
#End Region

#Region "Buttons"

    Private Sub ToolStripButtonExportBalance_Click(sender As Object, e As EventArgs) Handles ToolStripButtonExportBalance.Click
        Dim HeaderID As Integer = -1
        If DataGridview1.CurrentRow Is Nothing OrElse Not Int32.TryParse(DataGridview1.CurrentRow.Cells("OPExportBalanceHeaderID").Value.ToString, HeaderID) Then
            _Messenger.Message(853).Show()
            Exit Sub
        End If
        ExportBalance(HeaderID, DateTimePickerValueDate.Value.Date)
    End Sub

    ''' <summary>
    ''' Writes the OP balance of one OP export as DATEV booking files (ED/EV) into the OP balance
    ''' folder, after checking the mandate and DATEV settings. Returns the number of balanced OPs,
    ''' or -1 after a message.
    ''' </summary>
    Friend Function ExportBalance(ByVal OpExportBalanceHeaderID As Integer, ByVal ValueDate As Date) As Integer
        Dim Count As Integer = -1
        Dim Result As clsSELVEVELBase.ValidateResult = _Session.Datev.DatevWriter.Validate(clsSELVEVELBase.ValdiationLevels.Export)
        If Result.MessageID <> -1 Then
            _Messenger.Message(Result.MessageID).Show(Result.MsgParams)
            Return -1
        End If
        Try
            Count = _Session.Datev.DatevWriter.WriteOpExportBalance(OpExportBalanceHeaderID, ValueDate)
        Catch ex As Exception
            ' A foreign currency obligo or a missing transit account stops the export before any
            ' file is written; the reason is the exception's text.
            _Messenger.Message(857).Show(ex.Message)
            Return -1
        End Try
        _Session.Save(False)
        _Messenger.Message(856).Show(Count.ToString, _Session.MandateSettings.MandateSettingsRow.OpExportBalancesFolder)
        Return Count
    End Function
#End Region

#Region "Form events"
    Private Sub frmDFBOPExportBalanceHeaders_Shown_Or_Visible_Changed(sender As Object, e As EventArgs) Handles Me.Shown, Me.VisibleChanged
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
        End If
    End Sub

    Private Sub DataGridView1_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridview1.CellFormatting
        ' A header whose balance was never exported still holds the empty date.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso TypeOf e.Value Is Date Then
            Dim NullDate As New Date
            If CDate(e.Value) = NullDate Then
                e.Value = "noch nicht exportiert"
                e.FormattingApplied = True
            End If
        End If
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridview1.DataError
        ' Handling this event suppresses the grid's default error dialog.
        e.Cancel = True
    End Sub

#End Region
End Class
