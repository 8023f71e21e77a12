''' <summary>
''' Validates and watches the single mandate-settings row of a session's dataset. The Level overload
''' walks every column of tabMandateSettings and sends a fixed set of fields to the private field
''' check, stopping at the first failure. The control overload reads a TextBox or ComboBox, finds
''' its bound field, and reports any failure through an ErrorProvider or a message box. Field checks
''' return message IDs, where -1 means valid. A ColumnChanged handler passes changes of the
''' bookkeeping system, debtor export flag, mandate number or name to the session, and a bookkeeping
''' system change can be cancelled through NotifyBookkeepingSystemChanging.
''' </summary>
Friend Class clsMandateSettings
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing
    ''' <summary>
    ''' Declared WithEvents so that the ColumnChanged and ColumnChanging handlers below are bound to
    ''' the session's settings table.
    ''' </summary>
    Private WithEvents _dtMandateSettings As dtsSELVEVELSession.tabMandateSettingsDataTable = Nothing
    Private _CurrentBookkeepingsystemID As clsSELVEVELBase.BookkeepingSystemsID = clsSELVEVELBase.BookkeepingSystemsID.None
    ''' <summary>
    ''' Shared by the two folder checks, so each check sets GeneralMessage before it calls Validate.
    ''' </summary>
    Private _PathValidator As dekodiUniversal.Validators.PathValidator
    ''' <summary>
    ''' Its bounds and message are set again on each MandateNo check rather than once in the
    ''' constructor.
    ''' </summary>
    Private _MandateNoValidator As dekodiUniversal.Validators.IntegerValidator
    Private _PresentationListNoValidator As dekodiUniversal.Validators.IntegerValidator

    ''' <summary>
    ''' Raised synchronously from the field check before a new bookkeeping system is accepted. A
    ''' handler sets Cancel on the args to stop the change.
    ''' </summary>
    Friend Event NotifyBookkeepingSystemChanging(e As NotifyBookkeepingSystemChangedEventArgs)
    Friend Sub New(Session As clsSELVEVELSession)
        _Session = Session
        ' The messenger turns message IDs and their parameters into texts for the ErrorProvider
        ' and message boxes.
        _Messenger = Session.Parent.Messenger
        ' Arbeitsvariabeln initialisieren
        _dtMandateSettings = _Session.DataSet.tabMandateSettings
        ' Validierungen aufsetzen
        ' Pfade
        _PathValidator = New dekodiUniversal.Validators.PathValidator("Pfade")
        _PathValidator.EmptyAllowed = False
        ' Mandantennr
        _MandateNoValidator = New dekodiUniversal.Validators.IntegerValidator("MandanteNo")
        _MandateNoValidator.BasicType = GetType(Integer)
        ' Listennr letzter Export
        _PresentationListNoValidator = New dekodiUniversal.Validators.IntegerValidator("LastPresentationListNo")
        ' List numbers from 0 to 998 pass and empty text fails. For example "998" passes and "999"
        ' fails with message 784.
        With _PresentationListNoValidator
            .BasicType = GetType(Integer)
            .LowerBound = 0
            .ZeroAllowed = True
            .UpperBound = 998
            .EmptyAllowed = False
            .GeneralMessage = 784
        End With

    End Sub

    ''' <summary>
    ''' The fax template check goes through this property to reach the session's parent settings.
    ''' </summary>
    Friend ReadOnly Property Parent() As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    Friend ReadOnly Property MandateSettingsRow() As dtsSELVEVELSession.tabMandateSettingsRow
        Get
            ' Always reads the first row, so the table must already hold its row; indexing an
            ' empty row collection throws.
            Return _Session.DataSet.tabMandateSettings.Rows(0)
        End Get
    End Property

    ''' <summary>
    ''' Returns at the first failing field, so at most one error is reported per call. Level is not
    ''' read.
    ''' </summary>
    Friend Function Validate(Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim lResult As New clsSELVEVELBase.ValidateResult
        lResult.MessageID = -1
        lResult.MsgParams = New String() {}
        lResult.InvalidFieldName = ""
        lResult.LogicObject = Me
        ' Every column must appear in one of the two groups below. A column added to the table
        ' without being listed here makes the Case Else throw.
        For Each c As DataColumn In _Session.DataSet.tabMandateSettings.Columns
            Select Case c.ColumnName
                ' Columns in this group are accepted without any check.
                Case "MandateID",
                     "DatevProgFolder", "DatevExportFolder",
                     "ImpersonalAccountLength",
                     "DebtorsNoCircleStart", "DebtorsNoCircleEnd",
                     "DatevBeraterNo", "ScontoAccount",
                     "SELVEVELFaxWordTemplateFileName", "CurrentYear",
                     "SELVEVELFactoringTypeID", "LastImportDate", "LastImportStatus", "LastExportOPDate",
                     "LastExportOPFileName", "LastExportOPStatus", "FitFibuOPNr",
                     "UseDebtorExport", "IgnoreForeignCurrencies", "ExportOnlyDebtorsWithOP",
                     "LastExportDebtorDate", "LastExportDebtorFileName", "LastExportDebtorStatus",
                     "ExcludeAccountAnsprechpKund", "SELVEVELDebtorDefaultLimit",
                     "ExcludeAccountSortierschluessel",
                     "ExcludeInfoInhalt10", "BookkeepingSystemID", "AddisonImportFolder",
                     "OpExportBalancesTransitAccount", "LastOPExportBalanceDate", "LastOPExportBalanceFileName",
                     "LastOPExportBalanceStatus", "LastDatevAbrechnungsNr", "AutoAcceptDebtorDataChanges",
                     "DeleteOldSELVEVELExportFiles", "SELVEVELDebtorsHaveBeenRebuild",
                     "BookStornosAlwaysAsCreditItem", "SetDeleteFlagIfDebtorDoesNotExist",
                     "UseBookkeepingSystemLimit",
                     "MandateNamePresentationList", "SetDueToDate",
                     "DebtorNoCutDirection",
                     "UseDatevFields", "DatevFieldName", "DatevFieldUseMode", "DatevFieldOperator", "DatevFieldValue",
                     "FinancialYearBeginDay", "FinancialYearBeginMonth",
                     "DatevOPDataCategoryID", "DatevOPDataFormatVersion",
                     "DatevDebtorsCategoryID", "DatevDebtorsFormatVersion",
                     "DatevDataPath"
                    ' nichts

                Case "MandateNo", "MandateName", "SELVEVELExportFolder", "OpExportBalancesFolder",
                     "SELVEVELFactoringStartDate", "LastExportOPPresentationListNo"
                    ' The cell is passed as text, so a DBNull cell arrives as an empty string.
                    lResult = Validate(c.ColumnName, MandateSettingsRow(c.ColumnName).ToString)
                    If lResult.MessageID <> -1 Then
                        Return lResult
                    End If
                Case Else
                    Throw New ApplicationException("Validierung für unbekanntes Feld " & c.ColumnName)
            End Select
        Next
        ' If no field fails, this is the last field result, with MessageID -1 and that field's
        ' name, or the initial empty result if no checked column was found.
        Return lResult
    End Function

    ''' <summary>
    ''' Only TextBox and ComboBox are read. Any other control type returns the default result with
    ''' MessageID -1 and is not checked.
    ''' </summary>
    Friend Function Validate(Control As Control, ErrorProvider As ErrorProvider, fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim lResult As New clsSELVEVELBase.ValidateResult
        lResult.MessageID = -1
        lResult.MsgParams = New String() {}
        lResult.InvalidFieldName = ""
        lResult.LogicObject = Me

        Dim lValid As Boolean = False
        Dim lValue As String = ""
        Dim lField As String = ""

        If Control Is Nothing Then
            Throw New ArgumentException("Control wurde nicht angegeben!")
        End If

        If TypeOf Control Is TextBox Then
            Dim lCtrl As TextBox = Control
            lValid = True
            lValue = lCtrl.Text
        End If
        If TypeOf Control Is ComboBox Then
            Dim lCtrl As ComboBox = Control
            lValid = True
            lValue = ""
            Try
                ' With no selection SelectedValue is Nothing, so ToString throws and the value
                ' stays an empty string.
                lValue = lCtrl.SelectedValue.ToString
            Catch ex As Exception
                ' Do nothing
            End Try
        End If
        If lValid Then
            ' The field name comes from the control's data property. This overload is the only way
            ' BookkeepingSystemID and SELVEVELFaxWordTemplateFileName reach the field check.
            lField = clsUniversal.GetControlDataProperty(Control)
            If lField = "" Then
                Throw New ArgumentException("Feldname konnte nicht ermittelt werden!")
            End If
            lResult = Validate(lField, lValue)
            If ErrorProvider IsNot Nothing Then
                ' The old error is cleared first, so a control that is now valid loses its icon.
                ErrorProvider.SetError(Control, "")
                ErrorProvider.SetIconAlignment(Control, ErrorIconAlignment.MiddleLeft)
            End If

            ' Any non-negative ID is a failure. The ErrorProvider text and the message box use the
            ' same message and parameters.
            If lResult.MessageID >= 0 Then
                If ErrorProvider IsNot Nothing Then
                    ErrorProvider.SetError(Control, _Messenger.Message(lResult.MessageID).Text(lResult.MsgParams))
                End If
                If fShowMsg Then
                    _Messenger.Message(lResult.MessageID).Show(lResult.MsgParams)
                End If
            End If
        End If
        Return lResult
    End Function

    ''' <summary>
    ''' Checks one field's text and returns the result with the field's name. The first case lists
    ''' fields that are known but need no check. Any name not listed throws instead of passing.
    ''' </summary>
    Private Function Validate(FieldName As String, Value As String) As clsSELVEVELBase.ValidateResult
        Dim lMsgID As Integer = -1
        Dim lMsgParams As String() = {}
        Select Case FieldName
            Case "SELVEVELFactoringTypeID", "DeleteOldSELVEVELExportFiles", "BookStornosAlwaysAsCreditItem",
                 "SetDeleteFlagIfDebtorDoesNotExist", "UseBookkeepingSystemLimit",
                 "MandateNamePresentationList", "DebtorNoCutDirection",
                 "UseDatevFields", "DatevFieldName", "DatevFieldUseMode", "DatevFieldOperator", "DatevFieldValue"
                ' nichts
            Case "MandateName"
                ' A name of only spaces counts as empty and fails with 744.
                If Value.Trim.Length = 0 Then lMsgID = 744

            Case "MandateNo" ' Mandantennummer hard
                Dim lLower As Integer = 1
                Dim lUpper As Integer = 99999
                If MandateSettingsRow.BookkeepingSystemID = 1 Then lLower = 1 ' Addison
                ' The bounds are 1 to 99999. For example "100000" fails with 773, and the
                ' parameters carry "1" and "99999" for the message text.
                With _MandateNoValidator
                    .EmptyAllowed = False
                    .ZeroAllowed = True
                    .LowerBound = lLower
                    .UpperBound = lUpper
                    .GeneralMessage = 773
                End With
                If Not _MandateNoValidator.Validate(Value) Then
                    lMsgID = _MandateNoValidator.GeneralMessage
                    ReDim lMsgParams(2)
                    lMsgParams(0) = lLower.ToString
                    lMsgParams(1) = lUpper.ToString
                End If

            Case "LastExportOPPresentationListNo"
                If Not _PresentationListNoValidator.Validate(Value) Then
                    lMsgID = _PresentationListNoValidator.GeneralMessage
                End If

            Case "SELVEVELFactoringStartDate"
                Try
                    ' Any text that Convert.ToDateTime cannot parse, an empty string included,
                    ' gives 782.
                    Convert.ToDateTime(Value)
                Catch ex As Exception
                    lMsgID = 782
                End Try

            Case "BookkeepingSystemID"
                Dim lOldBooksystemID As clsSELVEVELBase.BookkeepingSystemsID = MandateSettingsRow.BookkeepingSystemID
                ' The text is converted to the enum implicitly, so it must be a number.
                Dim lNewBooksystemID As clsSELVEVELBase.BookkeepingSystemsID = Value
                If lNewBooksystemID <> lOldBooksystemID Then
                    ' Warnung anzeigen
                    Dim lCurrentBooksystemName As String =
                        _Session.Parent.DataSet.tabBookkeepingSystems.FindByBookkeepingSystemID(lOldBooksystemID).BookkeepingSystemName
                    Dim lNewBooksystemName As String =
                        _Session.Parent.DataSet.tabBookkeepingSystems.FindByBookkeepingSystemID(lNewBooksystemID).BookkeepingSystemName

                    Dim lArgs As New NotifyBookkeepingSystemChangedEventArgs(lCurrentBooksystemName, lNewBooksystemName)
                    RaiseEvent NotifyBookkeepingSystemChanging(lArgs)
                    If lArgs.Cancel Then
                        ' A cancelled change leaves as an exception rather than a message ID, so
                        ' callers of either public Validate overload must be ready to catch it.
                        Throw New BookkeepingChangeAbortedByUserExcpetions
                    End If

                End If

            Case "SELVEVELExportFolder"
                ' Path failures report 42. A valid path must then differ from the other folders of
                ' the current bookkeeping system. With system 0, a value equal to both of its
                ' folders ends with 44 because that check runs second.
                _PathValidator.GeneralMessage = 42
                If Not _PathValidator.Validate(Value) Then
                    lMsgID = _PathValidator.GeneralMessage
                End If
                If lMsgID = -1 Then
                    Select Case MandateSettingsRow.BookkeepingSystemID
                        Case 0 ' DATEV
                            If Value = MandateSettingsRow.DatevProgFolder Then lMsgID = 43
                            If Value = MandateSettingsRow.DatevExportFolder Then lMsgID = 44

                        Case 1 ' Addison
                            If Value = MandateSettingsRow.AddisonImportFolder Then lMsgID = 670
                    End Select
                End If

                ' With factoring type 1, the export folder must also differ from
                ' OpExportBalancesFolder.
                If lMsgID = -1 AndAlso MandateSettingsRow.SELVEVELFactoringTypeID = 1 AndAlso ' G2000
                    Value = MandateSettingsRow.OpExportBalancesFolder Then
                    lMsgID = 739
                End If

            Case "OpExportBalancesFolder" ' G2000
                ' For other factoring types this folder is not checked and always passes.
                If Not (MandateSettingsRow.SELVEVELFactoringTypeID = 1) Then Exit Select

                ' Failures report 685 here. The same shared validator reported 42 for the export
                ' folder.
                _PathValidator.GeneralMessage = 685
                If Not _PathValidator.Validate(Value) Then
                    lMsgID = _PathValidator.GeneralMessage
                End If

                ' Mirrors the check on SELVEVELExportFolder, so the clash is flagged from either
                ' field.
                If lMsgID = -1 AndAlso Value = MandateSettingsRow.SELVEVELExportFolder Then
                    lMsgID = 740
                End If

                ' Same clash checks as for the export folder, with their own message IDs 741, 742
                ' and 743.
                If lMsgID = -1 Then
                    Select Case MandateSettingsRow.BookkeepingSystemID
                        Case 0 ' DATEV
                            If Value = MandateSettingsRow.DatevProgFolder Then lMsgID = 741
                            If Value = MandateSettingsRow.DatevExportFolder Then lMsgID = 742

                        Case 1 ' Addison
                            If Value = MandateSettingsRow.AddisonImportFolder Then lMsgID = 743
                    End Select
                End If

            Case "SELVEVELFaxWordTemplateFileName"
                ' In ASP mode, or for a blank name, the file is not checked. Otherwise the trimmed
                ' path must exist, or the check fails with 88.
                If Not Parent.Parent.GeneralSettings.ASPMode AndAlso Value.Trim.Length > 0 AndAlso Not IO.File.Exists(Value.Trim) Then
                    lMsgID = 88
                End If

            Case Else
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")

        End Select

        ' MsgParams stays empty unless the MandateNo check failed.
        Return New clsSELVEVELBase.ValidateResult With {.MessageID = lMsgID, .MsgParams = lMsgParams,
                                        .InvalidFieldName = FieldName, .LogicObject = Me}
    End Function

    ''' <summary>
    ''' Passes real changes of four columns to the session. Other columns are not forwarded.
    ''' </summary>
    Private Sub _dtMandateSettings_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs) Handles _dtMandateSettings.ColumnChanged
        Dim lProcess As Boolean = True
        If e.Row Is Nothing Then lProcess = False
        ' Deleted or detached rows are skipped so that their values are never read.
        If lProcess AndAlso ((e.Row.RowState = DataRowState.Deleted) Or
                              (e.Row.RowState = DataRowState.Detached)) Then lProcess = False

        If lProcess Then
            Select Case e.Column.ColumnName
                Case _dtMandateSettings.BookkeepingSystemIDColumn.ColumnName,
                 _dtMandateSettings.UseDebtorExportColumn.ColumnName,
                 _dtMandateSettings.MandateNoColumn.ColumnName,
                 _dtMandateSettings.MandateNameColumn.ColumnName
                ' nichts

                Case Else ' Bearbeitung erforderlich
                    lProcess = True
            End Select
        End If


        '### Daten sind wirklich geändert worden ###
        If lProcess AndAlso Not MandateSettingsRow(e.Column, DataRowVersion.Current).Equals(e.ProposedValue) Then 'Original/Current/Proposed
            Select Case e.Column.ColumnName
                Case _dtMandateSettings.BookkeepingSystemIDColumn.ColumnName
                    ' A bookkeeping system change reaches the session from here. The cancel event
                    ' is raised earlier, in the field check.
                    _Session.OnBookkepingSystemChanged()

                Case _dtMandateSettings.UseDebtorExportColumn.ColumnName
                    _Session.OnUseDebtorExportChanged()

                Case _dtMandateSettings.MandateNoColumn.ColumnName,
                     _dtMandateSettings.MandateNameColumn.ColumnName
                    Dim lRow As dtsSELVEVELSession.tabMandateSettingsRow = e.Row
                    ' Either column change sends both current values, so the session always gets
                    ' the number and the name together.
                    _Session.OnMandateSettingsChanged(lRow.MandateNo, lRow.MandateName)
            End Select
        End If

    End Sub

    Private Sub _dtMandateSettings_ColumnChanging(sender As Object, e As DataColumnChangeEventArgs) Handles _dtMandateSettings.ColumnChanging
    End Sub

    ''' <summary>
    ''' Carries the current and the new bookkeeping system name to handlers of
    ''' NotifyBookkeepingSystemChanging. Cancel starts as False.
    ''' </summary>
    Friend Class NotifyBookkeepingSystemChangedEventArgs
        Private _CurrentBookkeepingSystemName As String = ""
        Private _NewBookeepingSystemName As String = ""
        Private _Cancel As Boolean

        Friend Sub New(CurrentBookkeepingSystemName As String, NewBookkeepingSystemName As String)
            _CurrentBookkeepingSystemName = CurrentBookkeepingSystemName
            _NewBookeepingSystemName = NewBookkeepingSystemName
            Cancel = False
        End Sub

        ''' <summary>
        ''' Read by the field check right after the event. True aborts the change by throwing.
        ''' </summary>
        Friend Property Cancel As Boolean
            Set(value As Boolean)
                _Cancel = value
            End Set
            Get
                Return _Cancel
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Thrown by the field check when a handler cancels a bookkeeping system change.
    ''' </summary>
    Friend Class BookkeepingChangeAbortedByUserExcpetions
        Inherits System.ApplicationException
    End Class
End Class
