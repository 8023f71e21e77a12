' Validates rows of the tabDFBOPsSended table in the session data set and writes the failures back
' as column and row errors. Entry points take a grid cell, a grid row or the whole table, and all
' of them end in the private per-field check, where MessageID -1 means valid. The grid entry
' points resolve the bound tabDFBOPsSendedRow first; the table entry point walks DFBOPsSendedView
' and validates every column of each row. Messages are looked up by ID through the shared
' Messenger, either shown at once or stored as error text.
Imports SELVEVEL.clsSELVEVELBase
Imports ixnoviaUniversal

Friend Class clsDFBOPsSended

    Private _SELVEVEL As clsSELVEVEL = Nothing
    Private _Messenger As Messenger = Nothing

    Private _DebtorNoValidator As Validators.IntegerValidator = Nothing

#Region " Constructor "

    Friend Sub New(ByVal SELVEVEL As clsSELVEVEL)
        _SELVEVEL = SELVEVEL

        ' The Messenger is taken from two levels up the parent chain once, at construction, and is
        ' reused for every message shown or stored.
        _Messenger = _SELVEVEL.Parent.Parent.Messenger

        ' The debtor number bounds are read from the mandate settings only here, so a later change
        ' to those settings needs a new instance to take effect.
        _DebtorNoValidator = New Validators.IntegerValidator("DebtorNo")
        With _DebtorNoValidator
            .BasicType = GetType(Integer)
            .LowerBound = _SELVEVEL.Parent.MandateSettings.MandateSettingsRow.DebtorsNoCircleStart
            .UpperBound = _SELVEVEL.Parent.MandateSettings.MandateSettingsRow.DebtorsNoCircleEnd
            .GeneralMessage = 708
            .ZeroAllowed = False
            .EmptyAllowed = False
        End With

    End Sub

#End Region

    Friend ReadOnly Property Parent() As clsSELVEVEL
        Get
            Return _SELVEVEL
        End Get
    End Property

    Friend ReadOnly Property DFBOPsSendedView() As DataView
        Get
            ' A new view is built on every access: no filter, current rows only, sorted by export
            ' date, account, document date and original document number; callers iterate it but
            ' never keep it.
            Return New DataView(_SELVEVEL.Parent.DataSet.tabDFBOPsSended, "", "SELVEVELExportDate, DebitorenKontoNr, Beleg_Datum, Beleg_Nr_Original", DataViewRowState.CurrentRows)
        End Get
    End Property


    ''' <summary>
    ''' Only DataGridViewCell is accepted; anything else, or Nothing, throws ArgumentException. New
    ''' rows and rows that are deleted, detached or have no bound item are skipped and return -1.
    ''' </summary>
    Friend Overloads Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = -1
        Result.MsgParams = {}
        Result.LogicObject = Me
        Result.InvalidFieldName = ""

        Dim fOK As Boolean = False

        Dim FieldValue As String = ""

        Dim fInEdit As Boolean = True
        Dim dgc As DataGridViewCell = Nothing

        Dim FieldName As String = ""

        Dim dr As dtsSELVEVELSession.tabDFBOPsSendedRow = Nothing

        If Control Is Nothing Then
            Throw New ArgumentException("Control wurde nicht angegeben!")
        End If

        If Not fOK Then
            If TypeOf Control Is DataGridViewCell Then
                dgc = CType(Control, DataGridViewCell)
                fOK = True

                If dgc.OwningRow.IsNewRow Then
                    fInEdit = False
                Else
                    ' EditedFormattedValue is read so a pending edit is checked before it is
                    ' committed to the row.
                    FieldValue = dgc.EditedFormattedValue.ToString
                End If

            End If
        End If

        If Not fOK Then
            Throw New ArgumentException("Control wird nicht unterstützt!")
        End If

        Dim OwningRow As DataGridViewRow

        If fInEdit Then
            OwningRow = CType(Control, DataGridViewCell).OwningRow

            If OwningRow Is Nothing OrElse OwningRow.DataBoundItem Is Nothing Then
                fInEdit = False
            End If

            If fInEdit Then
                If TypeOf OwningRow.DataBoundItem Is DataRowView Then
                    dr = CType(CType(OwningRow.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabDFBOPsSendedRow)
                End If

                If TypeOf OwningRow.DataBoundItem Is DataRow Then
                    dr = CType(OwningRow.DataBoundItem, dtsSELVEVELSession.tabDFBOPsSendedRow)
                End If

                If dr.RowState = DataRowState.Deleted Or dr.RowState = DataRowState.Detached Then
                    fInEdit = False
                End If
            End If

        End If

        If fInEdit Then
            ' The helper's result is used as the column name, and the per-field check must know
            ' that name or it throws.
            FieldName = clsUniversal.GetControlDataProperty(Control)

            If FieldName = "" Then
                Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")
            End If

            Result = Validate(dr, FieldName, FieldValue)

            If Not dgc Is Nothing Then
                ' Existing errors are cleared first so a corrected value removes its old mark;
                ' RowError is reset too, so it reflects only the cell checked last.
                dr.SetColumnError(FieldName, "")
                dr.RowError = ""

                If Result.MessageID >= 0 Then
                    If fShowMsg Then
                        _Messenger.Message(Result.MessageID).Show(Result.MsgParams)
                    Else
                        dr.SetColumnError(FieldName, _Messenger.Message(Result.MessageID).Text(Result.MsgParams))
                        dr.RowError = _Messenger.Message(771).Text
                    End If
                End If

                ' Redraws the cell so a newly set or cleared error shows at once.
                dgc.DataGridView.UpdateCellValue(dgc.ColumnIndex, dgc.RowIndex)
            End If
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Cells are checked with fShowMsg False, so errors are stored on the row and at most one
    ''' message pops up; the loop stops at the first failing cell, leaving later cells unchecked. A
    ''' Nothing row returns -1.
    ''' </summary>
    Friend Overloads Function Validate(ByVal dgr As DataGridViewRow, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = -1
        Result.MsgParams = {}
        Result.InvalidFieldName = ""
        Result.LogicObject = Me

        Dim fInEdit As Boolean = True

        If dgr Is Nothing Then
            fInEdit = False
        End If

        Try
            If fInEdit Then
                For Each cell As DataGridViewCell In dgr.Cells
                    Dim cellResult As clsSELVEVELBase.ValidateResult = Validate(cell, False)
                    If cellResult.MessageID <> -1 Then
                        Result = cellResult
                        Exit For
                    End If

                Next
                If fShowMsg And Result.MessageID <> -1 Then
                    _Messenger.Message(Result.MessageID).Show(Result.MsgParams)
                End If
            End If

        Catch Ex As Exception
            ' IndexOutOfRangeException is swallowed, and the result holds whatever was found
            ' before it; every other exception is rethrown.
            If TypeOf Ex Is IndexOutOfRangeException Then
                'Bewusst nix tun!
            Else
                Throw Ex
            End If

        End Try

        Return Result

    End Function


    ''' <summary>
    ''' Every row in the view is checked, even after one fails, so all rows get their error marks;
    ''' the result only says whether any row failed, with 771 and no field name.
    ''' </summary>
    Friend Overloads Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = -1
        Result.MsgParams = {}
        Result.InvalidFieldName = ""
        Result.LogicObject = Me

        For Each DrView As DataRowView In DFBOPsSendedView
            Dim dr As dtsSELVEVELSession.tabDFBOPsSendedRow = CType(DrView.Row, dtsSELVEVELSession.tabDFBOPsSendedRow)
            If Validate(dr).MessageID <> -1 Then
                Result.MessageID = 771
            End If
        Next

        Return Result

    End Function

    ''' <summary>
    ''' fValidDr becomes True as soon as any column fails.
    ''' </summary>
    Private Overloads Function Validate(ByVal dr As dtsSELVEVELSession.tabDFBOPsSendedRow) As clsSELVEVELBase.ValidateResult
        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = -1
        Result.MsgParams = {}
        Result.InvalidFieldName = ""
        Result.LogicObject = Me

        Dim fValidDr As Boolean = False

        Dim fInEdit As Boolean = True

        If dr Is Nothing Then
            fInEdit = False
        End If

        If fInEdit Then
            If dr.RowState = DataRowState.Detached Or dr.RowState = DataRowState.Deleted Then
                fInEdit = True
            End If
        End If


        If fInEdit Then
            ' Old errors are cleared first, so after the loop the row carries only the current
            ' failures.
            dr.ClearErrors()

            ' Every column in the table goes through the per-field check, so a column added to the
            ' table needs its own Case below, or this throws.
            For Each Col As DataColumn In dr.Table.Columns
                ' A DBNull value becomes an empty string here, so an empty date or document number
                ' fails like blank input.
                Dim ColumnVal As String = dr(Col.ColumnName).ToString

                Dim ValResult As clsSELVEVELBase.ValidateResult = Validate(dr, Col.ColumnName, ColumnVal)
                If ValResult.MessageID >= 0 Then
                    fValidDr = True
                    dr.SetColumnError(Col.ColumnName, _Messenger.Message(ValResult.MessageID).Text(ValResult.MsgParams))
                End If

            Next

            If fValidDr Then
                dr.RowError = _Messenger.Message(771).Text
                Result.MessageID = 771
            End If
        End If

        Return Result

    End Function

    ''' <summary>
    ''' MsgParams is always empty. For example, a Beleg_Datum of "abc" keeps 709 because TryParse
    ''' fails, while a parsable date resets it to -1.
    ''' </summary>
    Private Overloads Function Validate(ByVal drCurrDebtor As dtsSELVEVELSession.tabDFBOPsSendedRow, ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult
        Dim MessageID As Integer = -1
        Dim MessageParams As String() = {}

        Select Case FieldName
            ' These columns are never checked and always pass.
            Case "ID", "CanBeDeleted", "Description"
                'Do nothing

            Case "SELVEVELExportDate"
                ' Starts as failed and resets only when the trimmed value is non-empty and parses
                ' as a date under the current culture.
                MessageID = 707

                Dim dtDateTest As DateTime

                If Value.Trim.Length > 0 Then
                    If DateTime.TryParse(Value, dtDateTest) Then
                        MessageID = -1
                    End If
                End If

            Case "DebitorenKontoNr"
                If Not _DebtorNoValidator.Validate(Value) Then
                    ' On failure the message ID comes from the validator's InValidateMessage,
                    ' converted with CInt.
                    MessageID = CInt(_DebtorNoValidator.InValidateMessage)
                End If

            Case "Beleg_Datum"
                MessageID = 709

                Dim dtDateTest As DateTime

                If Value.Trim.Length > 0 Then
                    If DateTime.TryParse(Value, dtDateTest) Then
                        MessageID = -1
                    End If
                End If

            Case "Beleg_Nr_Original"
                ' Whitespace-only input counts as empty and fails with 710.
                If Value.Trim.Length = 0 Then
                    MessageID = 710
                End If

            Case Else
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")

        End Select

        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = MessageID
        Result.MsgParams = MessageParams
        Result.InvalidFieldName = FieldName
        Result.LogicObject = Me

        Return Result

    End Function

End Class
