' Validates the revenue accounts in the session's tabRevenueAccounts table, either one edited grid
' cell at a time or all current rows at once. Both public entry points lead to the private
' per-field Validate. That method checks RevAccountNo against a range validator built in the
' constructor, then checks that no row with a different ID has the same number. The cell path
' shows or stores errors through the session's Messenger. The whole-table path goes through the
' per-row Validate, which clears and then sets column and row errors on each row. Results come
' back as a ValidateResult, where MessageID -1 means no error.
Imports dekodiUniversal.Validators

Friend Class clsRevenueAccounts

    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing

    ''' <summary>
    ''' Range validator for RevAccountNo. It is set up once in the constructor and reused for every
    ''' check, and its bounds also serve as the message parameters.
    ''' </summary>
    Private _AccountValidator As IntegerValidator = Nothing
    ''' <summary>Einfacher Konstruktor, Referenz und Messenger speichern</summary>
    Friend Sub New(ByVal Session As clsSELVEVELSession)
        MyBase.New()
        _Session = Session
        ' The Messenger is read once through Session.Parent, so Session must not be Nothing and
        ' its Parent must already be set, or the constructor throws.
        _Messenger = _Session.Parent.Messenger

        _AccountValidator = New IntegerValidator("RevenueAccountNo")
        With _AccountValidator
            .BasicType = GetType(Integer)
            ' Accepted account numbers run from 1 to 99999999. Zero and empty values are rejected,
            ' so "0" or "" fail before the uniqueness check is reached.
            .LowerBound = 1
            .UpperBound = 99999999
            .ZeroAllowed = False
            .EmptyAllowed = False
            .GeneralMessage = 48
        End With
    End Sub

    ''' <summary>Referenz auf übergeordnetes Objekt (clsSELVEVELSession) liefern</summary>
    Friend ReadOnly Property Parent() As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    ''' <summary>Liefert die Revenue Accounts als Dataview für ein Grid.</summary>
    ''' <returns>DataView</returns>
    Friend ReadOnly Property RevenueAccountsView() As DataView
        Get
            ' A new view is built on each access. It has no filter, is sorted by RevAccountNo and
            ' shows only current rows, so deleted rows appear neither in the grid nor in the
            ' whole-table Validate.
            Return New DataView(_Session.DataSet.tabRevenueAccounts, "", "RevAccountNo", DataViewRowState.CurrentRows)
        End Get
    End Property

    ''' <summary>Einzelnen Wert eines Revenue Accounts validieren</summary>
    ''' <param name="Control">Steuerelement, in dem der Wert editiert wird</param>
    ''' <param name="fShowMsg">gefundene Fehler zeigen?</param>
    ''' <returns>Ergebnis ValidateResult</returns>
    Friend Function Validate(ByVal Control As Object, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

        Dim loResult As New clsSELVEVELBase.ValidateResult
        ' The default result means valid. Every path that skips validation below returns it
        ' unchanged.
        loResult.MessageID = -1 : loResult.MsgParams = New String() {} : loResult.LogicObject = Me : loResult.InvalidFieldName = ""

        Dim fAccepted As Boolean = False
        Dim sValue As String = ""
        Dim fDoValidate As Boolean = True
        Dim oCell As DataGridViewCell = Nothing
        Dim sProperty As String = ""
        Dim drAcc As dtsSELVEVELSession.tabRevenueAccountsRow = Nothing

        If Control Is Nothing Then Throw New ArgumentException("Control wurde nicht angegeben!")

        If Not fAccepted Then
            ' Only DataGridViewCell is supported. The placeholder new row is skipped, and the
            ' value checked is the edited formatted value, not the committed cell value.
            If TypeOf Control Is DataGridViewCell Then
                oCell = CType(Control, DataGridViewCell)
                fAccepted = True
                If oCell.OwningRow.IsNewRow Then fDoValidate = False Else sValue = oCell.EditedFormattedValue.ToString()
            End If
        End If

        If Not fAccepted Then Throw New ArgumentException("Control wird nicht unterstützt!")

        'Aktuelle Row ermitteln
        If fDoValidate Then
            Dim loRow As DataGridViewRow = CType(Control, DataGridViewCell).OwningRow
            ' A row with no bound item skips validation and returns the default valid result.
            If loRow Is Nothing OrElse loRow.DataBoundItem Is Nothing Then fDoValidate = False
            If fDoValidate Then
                'Wenn die DataBinding-Quelle eine DataView ist:
                If TypeOf loRow.DataBoundItem Is DataRowView Then drAcc = CType(CType(loRow.DataBoundItem, DataRowView).Row, dtsSELVEVELSession.tabRevenueAccountsRow)
                'Wenn die DataBinding-Quelle eine DataRow ist:
                If TypeOf loRow.DataBoundItem Is DataRow Then drAcc = CType(loRow.DataBoundItem, dtsSELVEVELSession.tabRevenueAccountsRow)
            End If
        End If

        'Welche Spalte soll validiert werden?
        If fDoValidate Then
            ' The column name is derived from the control. An empty name is treated as a usage
            ' error and throws, not as a validation failure.
            sProperty = clsUniversal.GetControlDataProperty(Control)
            If sProperty = "" Then Throw New ArgumentException("Feldname für Steuerelement konnte nicht ermittelt werden!")

            'Validieren, optional Fehler setzen und zurücklesen
            loResult = Validate(drAcc, sProperty, sValue)

            ' Old errors on the column and row are cleared first, so a value that is now valid
            ' removes stale marks. With fShowMsg the message is shown and no error stays on the
            ' row. Without it, the text is stored as the column error, plus the generic 751 row
            ' error, and the grid displays them after Refresh.
            If Not oCell Is Nothing Then
                drAcc.SetColumnError(sProperty, "")
                drAcc.RowError = ""
                If loResult.MessageID >= 0 Then
                    If fShowMsg Then
                        _Messenger.Message(loResult.MessageID).Show(loResult.MsgParams)
                    End If
                    If Not fShowMsg Then
                        drAcc.SetColumnError(sProperty, _Messenger.Message(loResult.MessageID).Text(loResult.MsgParams))
                        drAcc.RowError = _Messenger.Message(751).Text()
                    End If
                End If

                If TypeOf Control Is DataGridViewComboBoxCell Then oCell.Value = sValue
                oCell.DataGridView.Refresh()
            End If
        End If

        Return loResult
    End Function

    ''' <summary>Alle Revenue Accounts validieren</summary>
    ''' <param name="Level">Level (aktuell nicht ausgewertet)</param>
    ''' <returns>Ergebnis ValidateResult</returns>
    Friend Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim loResult As New clsSELVEVELBase.ValidateResult
        loResult.MessageID = -1 : loResult.MsgParams = New String() {} : loResult.InvalidFieldName = "" : loResult.LogicObject = Me

        Dim fAny As Boolean = False
        ' Each current row goes through the private per-row overload. A failure sets 751, but the
        ' loop keeps going so that every row gets its own error marks.
        For Each oTmp As DataRowView In RevenueAccountsView
            fAny = True

            Dim drRevenueAccount As dtsSELVEVELSession.tabRevenueAccountsRow = CType(oTmp.Row, dtsSELVEVELSession.tabRevenueAccountsRow)
            If Validate(drRevenueAccount).MessageID <> -1 Then
                loResult.MessageID = 751
            End If
        Next

        ' 752 is returned only when no row exists and nothing failed. With one or more rows the
        ' result is either -1 or 751. Level is not read.
        If loResult.MessageID = -1 And Not fAny Then
            loResult.MessageID = 752 'Keine Konten vorhanden
        End If

        Return loResult
    End Function

    ''' <summary>Angegebene DataRow (intern) validieren</summary>
    ''' <param name="dr">Zu validierende DataRow</param>
    ''' <returns>Ergebnis ValidateResult</returns>
    Private Function Validate(ByVal dr As dtsSELVEVELSession.tabRevenueAccountsRow) As clsSELVEVELBase.ValidateResult
        Dim loResult As New clsSELVEVELBase.ValidateResult
        loResult.MessageID = -1 : loResult.MsgParams = New String() {} : loResult.InvalidFieldName = "" : loResult.LogicObject = Me

        Dim columnErrors As Boolean = False
        Dim fDoValidate As Boolean = True

        ' A Nothing row returns the valid default.
        If dr Is Nothing Then fDoValidate = False
        If fDoValidate Then
            If dr.RowState = DataRowState.Detached Or dr.RowState = DataRowState.Deleted Then fDoValidate = True
        End If

        If fDoValidate Then

            'Alle Spalten in dieser Zeile validieren und Ergebnis protokollieren
            dr.ClearErrors()

            ' Every column is passed by name. The field overload throws for any column other than
            ' ID, Description and RevAccountNo, so a new column in tabRevenueAccounts needs a
            ' matching Case there.
            For Each oTmp As DataColumn In dr.Table.Columns
                ' Values are compared as strings. DBNull becomes an empty string, which the
                ' validator rejects because EmptyAllowed is False.
                Dim oValidateResult As clsSELVEVELBase.ValidateResult = Validate(dr, oTmp.ColumnName, dr(oTmp.ColumnName).ToString())
                If oValidateResult.MessageID >= 0 Then
                    columnErrors = True
                    dr.SetColumnError(oTmp.ColumnName, _Messenger.Message(oValidateResult.MessageID).Text(oValidateResult.MsgParams))
                End If
            Next
            If columnErrors Then
                dr.RowError = _Messenger.Message(751).Text()
                loResult.MessageID = 751 'Konten weisen Fehler auf
            End If
        End If

        Return loResult

    End Function

    ''' <summary>Einen Revenue Account validieren</summary>
    ''' <param name="drCurrAcc">DatenRow des Revenue Accounts</param>
    ''' <param name="FieldName">Spaltenname</param>
    ''' <param name="Value">Inhalt</param>
    ''' <returns>Ergebnis ValidateResult</returns>
    Private Function Validate(ByVal drCurrAcc As dtsSELVEVELSession.tabRevenueAccountsRow, ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult
        Dim iMsgNo As Integer = -1
        Dim sParams() As String = New String() {}

        'Je nach zu validierender Spalte...
        Select Case FieldName

            Case "ID", "Description" 'Nix tun

            Case "RevAccountNo"

                ' On a range failure the message ID comes from the validator and the bounds become
                ' the parameters. For example, "0" gives the parameters "1" and "99999999".
                If Not _AccountValidator.Validate(Value) Then
                    iMsgNo = CInt(_AccountValidator.InValidateMessage)
                    sParams = New String(2) {}
                    sParams(0) = _AccountValidator.LowerBound.ToString()
                    sParams(1) = _AccountValidator.UpperBound.ToString()
                End If

                ' Uniqueness is checked only after the range check passes, so Value is a valid
                ' integer when it goes into the RowFilter. Value "4711" on a row with ID 3 gives
                ' "RevAccountNo=4711 And ID<>3", and any match counts as a duplicate.
                If iMsgNo = -1 Then
                    'Zeilen mit anderer ID und gleicher Kontonummer suchen
                    Dim objView As DataView = New DataView(_Session.DataSet.tabRevenueAccounts, "RevAccountNo=" & Value.ToString() & " And ID<>" & drCurrAcc.ID.ToString(), "", DataViewRowState.CurrentRows)
                    Try
                        If Not objView Is Nothing Then
                            If objView.Count > 0 Then
                                iMsgNo = 753 'Kontonummer nicht eindeutig !
                                sParams = New String(1) {}
                                sParams(0) = Value
                            End If
                        End If
                    Finally
                        ' The temporary view is disposed even if counting throws.
                        If Not objView Is Nothing Then objView.Dispose()
                    End Try
                End If

            Case Else
                'Sicherheitshalber Fehlermeldung ausgeben!
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")

        End Select

        ' InvalidFieldName is set to FieldName even when MessageID is -1, so callers must test
        ' MessageID to tell success from failure.
        Return New clsSELVEVELBase.ValidateResult() With {
            .MessageID = iMsgNo,
            .MsgParams = sParams,
            .InvalidFieldName = FieldName,
            .LogicObject = Me
            }
    End Function


End Class
