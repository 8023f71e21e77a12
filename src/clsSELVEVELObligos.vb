' Keeps the rules for the obligo rows of the session data set: column defaults, field checks, row
' and grid validation, and removal of one obligo's dependent data. The constructor sets the
' defaults and builds three validators once. Every Validate overload ends in the private field
' check, which maps a column name to a rule and returns a message ID, with -1 meaning valid. The
' grid-cell overload checks the edited text and writes errors onto the bound row, and the grid-row
' overload runs it per cell until the first error. The level overload runs the row overload over
' every current row, and message texts and dialogs come from the session's Messenger.
Option Explicit On
Option Strict On

Imports dekodiUniversal

Friend Class clsSELVEVELObligos
    Private _SELVEVEL As clsSELVEVEL = Nothing
    Private _Messenger As Messenger = Nothing
    Private _ObligoValidator As Validators.IntegerValidator = Nothing
    Private _WKZValidator As Validators.StringValidator = Nothing
    Private _TransitAccountValidator As Validators.IntegerValidator = Nothing

    Friend Sub New(ByVal SELVEVEL As clsSELVEVEL)
        _SELVEVEL = SELVEVEL
        _Messenger = SELVEVEL.Parent.Parent.Messenger

        'Defaultwerte für die Tabelle setzen.
        Dim t As dtsSELVEVELSession.tabSELVEVELObligosDataTable = SELVEVEL.Parent.DataSet.tabSELVEVELObligos
        ' The date defaults equal the bounds accepted by the OPFrom and OPTo checks, so a new row
        ' starts with a valid period. The empty company-name default fails its 1 to 25 character
        ' check.
        t.SELVEVELObligoNrColumn.DefaultValue = 0
        t.CurrencyCodeColumn.DefaultValue = ""
        t.SELVEVELCompanyNameColumn.DefaultValue = ""
        t.OpExportBalancesTransitAccountColumn.DefaultValue = 0
        t.OPFromColumn.DefaultValue = New Date(2000, 1, 1)
        t.OPToColumn.DefaultValue = New Date(2050, 12, 31)

        'Validatoren initiieren.
        SetValidators()
    End Sub

    ''' <summary>
    ''' Builds the validators once for all later checks; the transit-account validator is applied
    ''' only when the mandate's factoring type ID is 1, as the field check shows.
    ''' </summary>
    Private Sub SetValidators()

        'SELVEVELObligoNr.
        _ObligoValidator = New Validators.IntegerValidator("ObligoNr") With _
        {
            .BasicType = GetType(Integer),
            .LowerBound = 1,
            .UpperBound = 9999,
            .ZeroAllowed = False,
            .EmptyAllowed = False,
            .GeneralMessage = 646
        }

        'CurrencyCode.
        _WKZValidator = New Validators.StringValidator("WKZ")
        Dim i As Integer
        Dim AllowedChars(26) As Char
        ' Chr(i + 65) yields "A" to "Z", so the allowed set is the upper-case letters, and
        ' MinLength and MaxLength of 3 ask for codes such as "EUR".
        For i = 0 To 25
            AllowedChars(i) = Chr(i + 65)
        Next
        _WKZValidator.AllowedChars = AllowedChars
        _WKZValidator.ZeroAllowed = False
        _WKZValidator.MinLength = 3
        _WKZValidator.MaxLength = 3
        _WKZValidator.GeneralMessage = 647

        'Transitaccount
        _TransitAccountValidator = New Validators.IntegerValidator("TransitAccount") With _
        {
            .BasicType = GetType(Integer),
            .LowerBound = 1,
            .UpperBound = 9999999999,
            .ZeroAllowed = False,
            .EmptyAllowed = False,
            .GeneralMessage = 686
        }
    End Sub

    Friend ReadOnly Property Parent() As clsSELVEVEL
        Get
            Return _SELVEVEL
        End Get
    End Property

    Friend ReadOnly Property HasObligos() As Boolean
        Get
            HasObligos = False

            ' Count also includes rows marked Deleted but not yet accepted.
            If _SELVEVEL.Parent.DataSet.tabSELVEVELObligos.Count > 0 Then
                HasObligos = True
            End If
        End Get
    End Property

    Friend ReadOnly Property SELVEVELObligosView() As DataView
        Get
            ' A new view on each read, limited to current rows and sorted by obligo number, then
            ' currency; the level overload walks it.
            SELVEVELObligosView = New DataView(_SELVEVEL.Parent.DataSet.tabSELVEVELObligos, "", _
                "SELVEVELObligoNr, CurrencyCode", DataViewRowState.CurrentRows)
        End Get
    End Property

    ''' <summary>
    ''' Removes data that hangs off one obligo. All of tabDFBOPs and tabSELVEVELObligoSums are
    ''' cleared whatever their obligo, the obligo's debtors are deleted and accepted, and its
    ''' included accounts are only marked Deleted. The obligo row itself is not touched here.
    ''' </summary>
    Friend Sub DeleteObligo(ByVal ObligoNo As Integer)
        With _SELVEVEL.Parent.DataSet
            .tabDFBOPs.Clear()
            .tabSELVEVELObligoSums.Clear()

            Using dvDebtors As New DataView(.tabSELVEVELDebtors, "SELVEVELObligoNr=" & ObligoNo.ToString, "", DataViewRowState.CurrentRows)
                For Each drv As DataRowView In dvDebtors
                    drv.Row.Delete()
                Next
            End Using
            ' AcceptChanges turns the debtor deletions into removals from the table, so no Deleted
            ' debtor rows remain.
            .tabSELVEVELDebtors.AcceptChanges()

            Using dvAccounts As New DataView(.tabIncludedAccounts, "SELVEVELObligoNr=" & ObligoNo.ToString, "", DataViewRowState.CurrentRows)
                For Each drv As DataRowView In dvAccounts
                    drv.Row.Delete()
                Next
            End Using
        End With
    End Sub

    ''' <summary>
    ''' Validates one grid cell; Nothing or any control that is not a cell throws. The new-row
    ''' placeholder and a row without a bound item count as valid, and otherwise the edited text is
    ''' checked under the column name the cell is bound to.
    ''' </summary>
    Friend Overloads Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim ReturnValue As New clsSELVEVELBase.ValidateResult
        With ReturnValue
            .MessageID = -1
            .MsgParams = New String() {}
            .LogicObject = Me
            .InvalidFieldName = ""
        End With

        Dim fSupported As Boolean = False

        'Wert, den das Steuerelement enthält.
        Dim Value As String = ""
        Dim fCheckValue As Boolean = True

        'Wenn DataGridView-Zelle, dann zugehöriges Row-Objekt bestimmen, sowie DataBoundItem-Objekt.
        Dim dgc As DataGridViewCell = Nothing
        Dim FieldName As String = ""
        Dim dr As dtsSELVEVELSession.tabSELVEVELObligosRow = Nothing
        If Control Is Nothing Then
            Throw New ArgumentException("Control wurde nicht angegeben!")
        End If
        If Not fSupported AndAlso TypeOf Control Is DataGridViewCell Then
            dgc = DirectCast(Control, DataGridViewCell)
            fSupported = True
            If dgc.OwningRow.IsNewRow Then
                fCheckValue = False
            Else
                ' EditedFormattedValue is the text currently in the editor, so a value is checked
                ' before it is committed to the row.
                Value = dgc.EditedFormattedValue.ToString
            End If
        End If

        'Nicht unterstützter Typ?
        If Not fSupported Then
            Throw New ArgumentException("Control wird nicht unterstützt!")
        End If

        'Row- und DataBoundItem-Objekt ermitteln.
        If fCheckValue Then
            Dim dgr As DataGridViewRow = DirectCast(Control, DataGridViewCell).OwningRow
            If dgr Is Nothing OrElse dgr.DataBoundItem Is Nothing Then
                fCheckValue = False
            End If
            If fCheckValue Then
                If TypeOf dgr.DataBoundItem Is DataRowView Then
                    ' The bound item must be a tabSELVEVELObligos row; DirectCast throws
                    ' InvalidCastException for a row of any other table.
                    dr = DirectCast(DirectCast(dgr.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabSELVEVELObligosRow)
                End If
                If TypeOf dgr.DataBoundItem Is DataRow Then
                    dr = DirectCast(dgr.DataBoundItem, dtsSELVEVELSession.tabSELVEVELObligosRow)
                End If
            End If
        End If

        'Jetzt den Wert überprüfen, sowie Fehlertext je nach möglichkeit setzen.
        If fCheckValue Then
            ' The name must match a case of the field check, which throws for unknown names.
            FieldName = clsUniversal.GetControlDataProperty(Control)
            If FieldName = "" Then
                Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")
            End If
            ReturnValue = Validate(FieldName, Value)

            'Fehlertext in Row und DGV-Zelle setzen bzw. löschen.
            If Not dgc Is Nothing Then
                ' Old errors are cleared first, so a corrected value loses its earlier error text.
                ' With fShowMsg the message appears as a dialog; without it, the specific text
                ' goes onto the column and generic message 761 onto the row.
                dr.SetColumnError(FieldName, "")
                dr.RowError = ""
                If ReturnValue.MessageID >= 0 Then
                    If fShowMsg Then
                        _Messenger.Message(ReturnValue.MessageID).Show(ReturnValue.MsgParams)
                    End If
                    If Not fShowMsg Then
                        dr.SetColumnError(FieldName, _Messenger.Message(ReturnValue.MessageID).Text(ReturnValue.MsgParams))
                        dr.RowError = _Messenger.Message(761).Text
                    End If
                End If

                If TypeOf Control Is DataGridViewComboBoxCell Then
                    dgc.Value = Value
                End If
                ' Repainting the grid makes the changed row and column error texts visible.
                dgc.DataGridView.Refresh()
            End If
        End If

        'Rückgabewert festlegen.
        Validate = ReturnValue
    End Function

    ''' <summary>
    ''' Validates a whole grid row by calling the cell overload per cell with fShowMsg False, so
    ''' errors land on the bound row, not in dialogs. It stops at the first failing cell, and only
    ''' that message is shown afterwards if asked. Nothing and the new-row placeholder return valid.
    ''' </summary>
    Friend Overloads Function Validate(ByVal dgr As DataGridViewRow, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

        'Der Rückgabewert wird hier vorbereitet.
        Dim ReturnValue As New clsSELVEVELBase.ValidateResult
        With ReturnValue
            .MessageID = -1
            .MsgParams = New String() {}
            .InvalidFieldName = ""
            .LogicObject = Me
        End With

        'Logikteil.
        Dim phase1 As Boolean = True

        'Zunächst ist zu klären, was insgesamt überprüft werden soll.
        If dgr Is Nothing Then
            phase1 = False
        End If
        If phase1 AndAlso dgr.IsNewRow Then
            phase1 = False
        End If

        'Die Validierung geht auch hier einfach über die Validierung der einzelnen Zellen vor sich.
        Try
            If phase1 Then
                For Each dgc As DataGridViewCell In dgr.Cells
                    Dim validate1 As clsSELVEVELBase.ValidateResult = Validate(CObj(dgc), False)
                    If validate1.MessageID <> -1 Then
                        ReturnValue = validate1
                        Exit For
                    End If
                Next
            End If

            'Ausgabe erledigen (sofern gewünscht).
            If fShowMsg And (ReturnValue.MessageID <> -1) Then
                _Messenger.Message(ReturnValue.MessageID).Show(ReturnValue.MsgParams)
            End If
        Catch ex As Exception

            'Meist sind es IndexOutOftrangeExceptions, wenn irgendwas mit dem gewählten
            'Row nicht stimmt oder Cellnamen falsch sind. Die können wir ignorieren.
            If Not TypeOf ex Is IndexOutOfRangeException Then
                ' Only other exception types are rethrown. A swallowed IndexOutOfRangeException
                ' keeps the result reached before it, which is valid if no cell had failed yet.
                Throw ex
            End If
        End Try

        'Rückgabe.
        Validate = ReturnValue
    End Function

    ''' <summary>
    ''' Runs the row overload on every current row without stopping early, so each row gets its
    ''' error marks; the result is 761 if any row failed, else -1.
    ''' </summary>
    Friend Overloads Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult

        'Der Rückgabewert wird hier vorbereitet.
        Dim ReturnValue As New clsSELVEVELBase.ValidateResult
        With ReturnValue
            .MessageID = -1
            .MsgParams = New String() {}
            .InvalidFieldName = ""
            .LogicObject = Me
        End With

        'Validieren.
        For Each drv As DataRowView In SELVEVELObligosView
            Dim dr As dtsSELVEVELSession.tabSELVEVELObligosRow = DirectCast(drv.Row, dtsSELVEVELSession.tabSELVEVELObligosRow)
            If Validate(dr).MessageID <> -1 Then
                ReturnValue.MessageID = 761
            End If
        Next

        'Rückgabe.
        Validate = ReturnValue
    End Function

    ''' <summary>
    ''' Validates one data row and marks its errors on the row itself; Nothing returns valid.
    ''' </summary>
    Private Overloads Function Validate(ByVal dr As dtsSELVEVELSession.tabSELVEVELObligosRow) As clsSELVEVELBase.ValidateResult

        'Der Rückgabewert wird hier vorbereitet.
        Dim ReturnValue As New clsSELVEVELBase.ValidateResult
        With ReturnValue
            .MessageID = -1
            .MsgParams = New String() {}
            .InvalidFieldName = ""
            .LogicObject = Me
        End With

        'Logik.
        Dim fError As Boolean = False
        Dim phase1 As Boolean = True

        'Zunächst sehen wir, ob die Zeile etwas enthält, was sich zu prüfen lohnt.
        If dr Is Nothing Then
            phase1 = False
        End If
        If phase1 AndAlso ((dr.RowState = DataRowState.Detached) Or (dr.RowState = DataRowState.Deleted)) Then
            phase1 = True
        End If

        'Die Validierung einer ganzen Zeile funktioniert so, das alle Spalten geprüft werden.
        'Werden fehlerhafte Werte gefunden, werden in der Spalte und vorsichtshalber auch
        'in der Row der Fehlertext hinterlegt. Anschliessend ist über GetErrors() an das
        'entsprechende Row-Objekt sehr leicht zu prüfen, ob die Zeile Fehler enthält.
        If phase1 Then
            ' The row is checked column by column. Because unknown field names throw in the field
            ' check, every column of tabSELVEVELObligos must have a case there.
            dr.ClearErrors()
            ' Old marks are cleared before this loop, so only current faults remain. Each value is
            ' checked as its ToString text, so dates become culture-formatted text that the date
            ' checks parse back.
            For Each dc As DataColumn In dr.Table.Columns
                Dim verify As clsSELVEVELBase.ValidateResult = Validate(dc.ColumnName, dr(dc.ColumnName).ToString)
                If verify.MessageID >= 0 Then
                    fError = True
                    ' The column gets the message text with its parameters, while the caller only
                    ' receives the generic 761 set below.
                    dr.SetColumnError(dc.ColumnName, _Messenger.Message(verify.MessageID).Text(verify.MsgParams))
                End If
            Next

            'Weitere bilaterale Regeln prüfen.
            If Not fError Then

                'Datum muss Start- kleiner als Enddatum sein.
                If dr.OPFrom > dr.OPTo Then
                    ' The period rule runs only when every column passed, so both dates are
                    ' already in range; an OPFrom later than OPTo marks OPFrom with message 788.
                    dr.SetColumnError("OPFrom", _Messenger.Message(788).Text)
                    fError = True
                End If
            End If

            'Nun noch die Zeile setzen.
            If fError Then
                ' A failing column or a broken period rule gives the row generic text 761, and 761
                ' is what callers receive.
                dr.RowError = _Messenger.Message(761).Text
                ReturnValue.MessageID = 761
            End If
        End If

        'Rückgabe.
        Validate = ReturnValue
    End Function

    ''' <summary>
    ''' Checks one text value against the rule for its column name and returns that rule's message
    ''' ID, or -1 when valid; InvalidFieldName carries the name passed in, even on success.
    ''' </summary>
    Private Overloads Function Validate(ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult

        'ID des Fehler die man bekommen könnte.
        Dim RetValid As Integer = -1

        'Parameter der Fehlermeldungen, falls benötigt.
        Dim RetParams() As String = New String() {}

        'Der Rückgabewert wird hier vorbereitet.
        Dim ReturnValue As New clsSELVEVELBase.ValidateResult
        With ReturnValue
            .MessageID = RetValid
            .MsgParams = RetParams
            .InvalidFieldName = FieldName
            .LogicObject = Me
        End With

        'Prüfung.
        Select Case FieldName
            Case "SELVEVELObligoNr"

                'Obligo-Nummer.
                If Not _ObligoValidator.Validate(CObj(Value)) Then
                    ' The validator's InValidateMessage is converted into the message ID returned
                    ' to the caller.
                    RetValid = CType(_ObligoValidator.InValidateMessage, Integer)
                End If
            Case "CurrencyCode"

                'Währung.
                If Not _WKZValidator.Validate(CObj(Value)) Then
                    RetValid = CType(_WKZValidator.InValidateMessage, Integer)
                End If
            Case "OpExportBalancesTransitAccount"

                'Transitaccount.
                If _SELVEVEL.Parent.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then
                    If Not _TransitAccountValidator.Validate(CObj(Value)) Then
                        RetValid = CType(_TransitAccountValidator.InValidateMessage, Integer)
                    End If
                End If

            Case "OPFrom"

                ' The case starts as invalid (786) and is cleared only when the text parses as a
                ' date under the current culture and lies within the bounds of the column
                ' defaults. A time later than midnight on the upper bound's day already falls
                ' outside.
                RetValid = 786
                Dim d1 As Date
                If Date.TryParse(Value, d1) Then
                    If d1 >= New Date(2000, 1, 1) And d1 <= New Date(2050, 12, 31) Then
                        RetValid = -1
                    End If
                End If
            Case "OPTo"

                ' Same rule for OPTo, with message 787.
                RetValid = 787
                Dim d1 As Date
                If Date.TryParse(Value, d1) Then
                    If d1 >= New Date(2000, 1, 1) And d1 <= New Date(2050, 12, 31) Then
                        RetValid = -1
                    End If
                End If
            Case "SELVEVELCompanyName"

                'Bezeichnung.
                Dim L1 As Integer = Value.ToString.Trim.Length
                ' Whitespace-only names count as empty, so a name needs 1 to 25 characters after
                ' trimming, else message 650.
                If L1 = 0 Or L1 > 25 Then
                    RetValid = 650
                End If
            Case Else
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")
        End Select

        'Rückgabewert festlegen.
        ReturnValue.MessageID = RetValid
        ReturnValue.MsgParams = RetParams
        ReturnValue.InvalidFieldName = FieldName
        ReturnValue.LogicObject = Me

        'Rückgabe
        Validate = ReturnValue
    End Function
End Class
