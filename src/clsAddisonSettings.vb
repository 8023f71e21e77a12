' Checks the settings held in the single row of the session's tabMandateSettings table, either
' column by column or for one bound form control, and returns a ValidateResult whose MessageID is
' -1 when the value passes. Both Friend Validate overloads feed into the private
' Validate(FieldName, Value), which chooses the rule by field name. Those rules are a folder
' check, range checks through four integer validators, and cross-checks of the debtor number
' circle against the values stored in the row. The control overload also shows any failure through
' an ErrorProvider and the shared Messenger.
Imports dekodiUniversal

Friend Class clsAddisonSettings

    Private _Addison As clsAddison = Nothing
    ''' <summary>
    ''' Taken from the clsAddison passed in, and its Parent supplies the Messenger used for error
    ''' texts.
    ''' </summary>
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing

    ''' <summary>
    ''' Shared by DebtorsNoCircleStart, DebtorsNoCircleEnd and ScontoAccount, so each of those cases
    ''' sets the bounds and flags again before validating; its settings are whatever the last such
    ''' case left.
    ''' </summary>
    Private _AccountValidator As Validators.IntegerValidator
    ''' <summary>
    ''' These three validators are configured once in the constructor and are never changed
    ''' afterwards.
    ''' </summary>
    Private _DefaultLimitValidator As Validators.IntegerValidator
    Private _CurrentYearValidator As Validators.IntegerValidator
    Private _SortKeyValidator As Validators.IntegerValidator

    Friend Sub New(ByVal Addison As clsAddison)

        _Addison = Addison
        _Session = _Addison.Parent

        _Messenger = _Session.Parent.Messenger

        ' Only BasicType is set here, because the private Validate sets the bounds for each
        ' account-like field.
        _AccountValidator = New Validators.IntegerValidator("Konten")
        With _AccountValidator
            .BasicType = GetType(Integer)
        End With

        _DefaultLimitValidator = New Validators.IntegerValidator("Standardlimits")
        With _DefaultLimitValidator
            .BasicType = GetType(Integer)
            .GeneralMessage = 666
            .LowerBound = 0
            .UpperBound = 9999999
            .ZeroAllowed = True
            .EmptyAllowed = False
        End With

        _CurrentYearValidator = New Validators.IntegerValidator("Jahr")
        With _CurrentYearValidator
            .BasicType = GetType(Integer)
            .GeneralMessage = 41
            .LowerBound = 2009
            ' The upper bound is fixed when the object is built, so an instance created in year Y
            ' accepts 2009 to Y+1 and does not move when the year changes while it lives.
            .UpperBound = Now.Year + 1
            .ZeroAllowed = False
            .EmptyAllowed = False
        End With

        _SortKeyValidator = New Validators.IntegerValidator("Sortierschlüssel")
        With _SortKeyValidator
            .BasicType = GetType(Integer)
            .GeneralMessage = 671
            .LowerBound = 0
            .UpperBound = 9
            .ZeroAllowed = True
            .EmptyAllowed = False
        End With

    End Sub

    Friend ReadOnly Property Parent As clsAddison
        Get
            Return _Addison
        End Get
    End Property

    Friend ReadOnly Property MandateSettingsRow() As dtsSELVEVELSession.tabMandateSettingsRow
        Get
            ' Reads row 0 with no check, so an empty tabMandateSettings table makes this getter
            ' throw instead of returning Nothing.
            Return CType(_Session.DataSet.tabMandateSettings.Rows(0), dtsSELVEVELSession.tabMandateSettingsRow)
        End Get
    End Property

    ''' <summary>
    ''' Runs over every column of the table in order and stops at the first failing field. When
    ''' everything passes, it returns the result of the last column it checked, whose MessageID is
    ''' -1.
    ''' </summary>
    Friend Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult

        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = -1
        Result.MsgParams = {}
        Result.InvalidFieldName = ""
        Result.LogicObject = Me

        'alle Felder validieren:
        For Each Column As DataColumn In _Session.DataSet.tabMandateSettings.Columns

            ' Columns listed with an empty body are accepted without any check. Every column must
            ' appear somewhere in this Select, because an unlisted one reaches Case Else and
            ' throws.
            Select Case Column.ColumnName
                Case "MandateID"
                Case "MandateNo"
                Case "MandateName"
                Case "DatevProgFolder"
                Case "DatevExportFolder"
                Case "ImpersonalAccountLength"
                Case "DatevBeraterNo"
                Case "ScontoAccount"
                Case "SELVEVELFaxWordTemplateFileName"
                Case "CurrentYear"
                Case "SELVEVELFactoringTypeID"
                Case "SELVEVELExportFolder"
                Case "LastImportDate"
                Case "LastImportStatus"
                Case "LastExportOPDate"
                Case "LastExportOPFileName"
                Case "LastExportOPStatus"
                Case "LastExportDebtorDate"
                Case "LastExportDebtorFileName"
                Case "LastExportDebtorStatus"
                Case "ExcludeAccountAnsprechpKund"
                Case "SELVEVELDebtorDefaultLimit"
                Case "ExcludeInfoInhalt10"
                Case "BookkeepingSystemID"
                Case "OpExportBalancesFolder"
                Case "OpExportBalancesTransitAccount"
                Case "LastOPExportBalanceDate"
                Case "LastOPExportBalanceFileName"
                Case "LastOPExportBalanceStatus"
                Case "LastDatevAbrechnungsNr"
                Case "SetDeleteFlagIfDebtorDoesNotExist"
                Case "AutoAcceptDebtorDataChanges"
                Case "DeleteOldSELVEVELExportFiles"
                Case "SELVEVELDebtorsHaveBeenRebuild"
                Case "BookStornosAlwaysAsCreditItem"
                Case "IgnoreForeignCurrencies"
                Case "SetDeleteFlagIfDebtorDoesNotExist"
                Case "UseBookkeepingSystemLimit"
                Case "SELVEVELFactoringStartDate"
                Case "LastExportOPPresentationListNo"
                Case "MandateNamePresentationList"
                Case "SetDueToDate"
                Case "UseDatevFields"
                Case "DatevFieldName"
                Case "DatevFieldUseMode"
                Case "DatevFieldOperator"
                Case "DatevFieldValue"
                Case "FinancialYearBeginDay", "FinancialYearBeginMonth", "DatevOPDataCategoryID", "DatevOPDataFormatVersion", "DatevDebtorsCategoryID", "DatevDebtorsFormatVersion", "DatevDataPath"
                '------------------------------------------
                Case "AddisonImportFolder",
                     "DebtorsNoCircleStart",
                     "DebtorsNoCircleEnd",
                     "ExcludeAccountSortierschluessel",
                     "FitFibuOPNr",
                     "UseDebtorExport",
                     "ExportOnlyDebtorsWithOP",
                     "IgnoreForeigNCurrencies",
                     "DebtorNoCutDirection"

                    'aufzurufende Validierungsfunktionen
                    Result = Validate(Column.ColumnName, MandateSettingsRow(Column.ColumnName).ToString)
                    ' The first error wins, so later columns are not checked and the caller sees
                    ' only this field's result.
                    If Result.MessageID <> -1 Then
                        Exit For
                    End If

                Case Else
                    Throw New ApplicationException("Validierung für unbekanntes Feld " & Column.ColumnName)
            End Select

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Handles only TextBox and ComboBox. For any other control type, it returns the initial result
    ''' with MessageID -1 and leaves the ErrorProvider untouched.
    ''' </summary>
    Friend Function Validate(ByVal Control As Windows.Forms.Control, ByVal ErrorProvider As Windows.Forms.ErrorProvider, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult

        Dim Result As New clsSELVEVELBase.ValidateResult

        Result.MessageID = -1
        Result.MsgParams = {}
        Result.InvalidFieldName = ""
        Result.LogicObject = Me

        Dim fIsMine As Boolean = False
        Dim Value As String = ""
        Dim FieldName As String = ""

        If Control Is Nothing Then
            Throw New ArgumentException("Control wurde nicht angegeben!")
        End If

        If TypeOf (Control) Is Windows.Forms.TextBox Then
            Dim TextBox As Windows.Forms.TextBox = CType(Control, Windows.Forms.TextBox)
            fIsMine = True
            Value = TextBox.Text
        End If

        If TypeOf (Control) Is Windows.Forms.ComboBox Then
            Dim ComboBox As Windows.Forms.ComboBox = CType(Control, Windows.Forms.ComboBox)
            fIsMine = True
            Value = ""
            Try
                ' SelectedValue is Nothing when nothing is selected, so ToString throws here; the
                ' exception is swallowed and Value stays "", which then goes to the field's rule.
                Value = ComboBox.SelectedValue.ToString
            Catch ex As Exception
            End Try
        End If

        'jetzt validieren, falls Control von diesem Objekt betreut wird:
        If fIsMine Then

            'Feldname ermitteln:
            FieldName = clsUniversal.GetControlDataProperty(Control)
            ' The field name comes from the control's data binding, and it must match a case in
            ' the private Validate or that call throws.
            If FieldName = "" Then Throw New ArgumentException("Feldname konnte nicht ermittelt werden!")

            Result = Validate(FieldName, Value)

            'eventuelle Fehlermeldung anzeigen:
            If ErrorProvider IsNot Nothing Then
                ' The old error is cleared first, so a value that now passes removes the icon left
                ' by an earlier failure.
                ErrorProvider.SetError(Control, "")
                ErrorProvider.SetIconAlignment(Control, Windows.Forms.ErrorIconAlignment.MiddleLeft)
            End If
            ' Any ID of 0 or more is an error, which covers every ErrNr the private Validate can
            ' set.
            If Result.MessageID >= 0 Then
                'Fehler entdeckt: Message ausgeben:
                If ErrorProvider IsNot Nothing Then
                    ErrorProvider.SetError(Control, _Messenger.Message(Result.MessageID).Text(Result.MsgParams))
                End If
                If fShowMsg Then
                    _Messenger.Message(Result.MessageID).Show(Result.MsgParams)
                End If
            End If
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The string Value is checked against rules picked by FieldName, and a ValidateResult is
    ''' always built with InvalidFieldName set, even when ErrNr stays -1.
    ''' </summary>
    Private Function Validate(ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult

        Dim ErrNr As Integer = -1
        Dim ErrMsgParams() As String = {}

        Select Case FieldName
            Case "FitFibuOPNr"
            Case "UseDebtorExport"
            Case "AutoAcceptDebtorDataChanges"
            Case "ExportOnlyDebtorsWithOP"
            Case "IgnoreForeigNCurrencies"
            Case "SetDeleteFlagIfDebtorDoesNotExist"
            Case "UseBookkeepingSystemLimit"
            Case "SELVEVELFactoringStartDate"
            Case "SetDueToDate"
            Case "DebtorNoCutDirection"
            Case "UseDatevFields"
            Case "DatevFieldName"
            Case "DatevFieldUseMode"
            Case "DatevFieldOperator"
            Case "DatevFieldValue"
            Case "FinancialYearBeginMonth"
            Case "DatevOPDataCategoryID"
            Case "DatevOPDataFormatVersion"
            Case "DatevDebtorsCategoryID"
            Case "DatevDebtorsFormatVersion"
            Case "DatevDataPath"

            Case "AddisonImportFolder"
                ' Directory.Exists is false for an empty or missing path, so an empty folder fails
                ' here too.
                If Not System.IO.Directory.Exists(Value) Then ErrNr = 694
                ' This is only checked when the folder exists, and it is an exact string
                ' comparison, so the same folder written with a trailing backslash or in another
                ' case is not caught.
                If ErrNr = -1 AndAlso Value = MandateSettingsRow.SELVEVELExportFolder Then
                    ErrNr = 747
                End If

            ' For example, "5000" fails the range 10000..999999999. "20000" passes the range but
            ' fails with 38 when the stored DebtorsNoCircleEnd is 15000.
            Case "DebtorsNoCircleStart"
                With _AccountValidator
                    .GeneralMessage = 37
                    .LowerBound = 10000
                    .UpperBound = 999999999
                    .EmptyAllowed = False
                    .ZeroAllowed = False
                End With
                If Not _AccountValidator.Validate(Value) Then
                    ErrNr = _AccountValidator.InValidateMessage
                    ' Slots 0 and 1 carry the current lower and upper bound as parameters for the
                    ' message text.
                    ReDim ErrMsgParams(2)
                    ErrMsgParams(0) = _AccountValidator.LowerBound.ToString
                    ErrMsgParams(1) = _AccountValidator.UpperBound.ToString
                Else
                    ' The comparison uses the end value already stored in the row, not one still
                    ' being edited, so the order in which start and end are written back matters.
                    If Value > MandateSettingsRow.DebtorsNoCircleEnd Then
                        ErrNr = 38
                    End If
                End If

            ' The minimum is one above the start's minimum of 10000. A start of 20000 with end
            ' 15000 fails with 40, while equal start and end pass both checks.
            Case "DebtorsNoCircleEnd"
                With _AccountValidator
                    .GeneralMessage = 39
                    .LowerBound = 10001
                    .UpperBound = 999999999
                    .EmptyAllowed = False
                    .ZeroAllowed = False
                End With
                If Not _AccountValidator.Validate(Value) Then
                    ErrNr = _AccountValidator.InValidateMessage
                    ReDim ErrMsgParams(2)
                    ErrMsgParams(0) = _AccountValidator.LowerBound.ToString
                    ErrMsgParams(1) = _AccountValidator.UpperBound.ToString
                Else
                    If Value < MandateSettingsRow.DebtorsNoCircleStart Then
                        ErrNr = 40
                    End If
                End If

            ' Allows 0 to 9999999, including zero but not empty. No bound parameters are passed,
            ' unlike the debtor circle cases.
            Case "SELVEVELDebtorDefaultLimit"
                If Not _DefaultLimitValidator.Validate(Value) Then
                    ErrNr = _DefaultLimitValidator.InValidateMessage
                End If

            Case "ScontoAccount"
                ' Resets the shared validator to 0..99999999 and allows zero, overriding whatever
                ' a debtor circle check left.
                With _AccountValidator
                    .GeneralMessage = 49
                    .LowerBound = 0
                    .UpperBound = 99999999
                    .EmptyAllowed = False
                    .ZeroAllowed = True
                End With
                If Not _AccountValidator.Validate(Value) Then
                    ErrNr = _AccountValidator.InValidateMessage
                End If

            Case "CurrentYear"
                If Not _CurrentYearValidator.Validate(Value) Then
                    ErrNr = _CurrentYearValidator.InValidateMessage
                End If

            Case "ExcludeAccountSortierschluessel"
                ' Allows the single digits 0 to 9.
                If Not _SortKeyValidator.Validate(Value) Then
                    ErrNr = _SortKeyValidator.InValidateMessage
                End If

            Case Else
                ' This is reached only from the control overload, because the column loop routes
                ' just the fields listed there, and it happens when a control is bound to a field
                ' missing from this Select.
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")
        End Select

        Return New clsSELVEVELBase.ValidateResult With {.MessageID = ErrNr, .MsgParams = ErrMsgParams, .InvalidFieldName = FieldName, .LogicObject = Me}

    End Function

End Class
