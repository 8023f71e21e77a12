' Validates the DATEV-related mandate settings held in the first row of the session's
' tabMandateSettings table, either all at once or for one bound form control. Both public Validate
' overloads hand a field name and its text value to the private Validate, which picks the rule by
' field name and returns a message ID, where -1 means valid. Some rules compare the value with
' other fields already stored in the settings row, so the result depends on what the row holds
' when validation runs. Integer rules are delegated to IntegerValidator instances configured in
' the constructor. The account validator is the exception: it is reconfigured before each use.
Option Explicit On
Option Strict On
Option Infer Off
Imports dekodiUniversal

Friend Class clsDatevSettings

    ''' <summary>
    ''' Navigation references fixed in the constructor: the session is taken from the DATEV object's
    ''' Parent, and the messenger is reached through the session's Parent.
    ''' </summary>
    Private _Datev As clsDatev = Nothing
    Private _Session As clsSELVEVELSession = Nothing
    Private _Messenger As Messenger = Nothing

    ''' <summary>
    ''' One validator per integer rule. _AccountValidator is shared by three fields, and each Case
    ''' sets its bounds and message just before calling it.
    ''' </summary>
    Private _DatevBeraterNoValidator As Validators.IntegerValidator
    Private _AccountValidator As Validators.IntegerValidator
    Private _DefaultLimitValidator As Validators.IntegerValidator
    Private _CurrentYearValidator As Validators.IntegerValidator
    Private _FinancialYearBeginDayValidator As Validators.IntegerValidator

#Region "Constructor and Load"
    ''' <summary>
    ''' Builds the fixed-range validators once. Their GeneralMessage values are the message IDs
    ''' reported when a value is invalid.
    ''' </summary>
    Friend Sub New(ByVal Datev As clsDatev)
        _Datev = Datev
        _Session = _Datev.Parent
        _Messenger = _Session.Parent.Messenger
        _DatevBeraterNoValidator = New Validators.IntegerValidator("DatevBeraterNo")
        With _DatevBeraterNoValidator
            .BasicType = GetType(Int32)
            .GeneralMessage = 35
            .LowerBound = 1
            .UpperBound = 99999999
            .ZeroAllowed = False
            .EmptyAllowed = False
        End With
        ' Only the basic type is set here. Bounds, message and empty/zero flags are set per field
        ' inside the private Validate.
        _AccountValidator = New Validators.IntegerValidator("Konten")
        _AccountValidator.BasicType = GetType(Int32)
        _DefaultLimitValidator = New Validators.IntegerValidator("Standardlimits")
        With _DefaultLimitValidator
            .BasicType = GetType(Int32)
            .GeneralMessage = 666
            .LowerBound = 0
            .UpperBound = 9999999
            .ZeroAllowed = True
            .EmptyAllowed = False
        End With
        _CurrentYearValidator = New Validators.IntegerValidator("Jahr")
        With _CurrentYearValidator
            .BasicType = GetType(Int32)
            .GeneralMessage = 41
            .LowerBound = 2009
            ' The upper bound is taken from the clock when this object is built, so the accepted
            ' range runs from 2009 to the year after construction and does not move while the
            ' object lives.
            .UpperBound = Now.Year + 1
            .ZeroAllowed = False
            .EmptyAllowed = False
        End With
        _FinancialYearBeginDayValidator = New Validators.IntegerValidator("FinancialYearBeginDay")
        With _FinancialYearBeginDayValidator
            .BasicType = GetType(Int32)
            .GeneralMessage = 809
            .LowerBound = 1
            .UpperBound = 31
            .EmptyAllowed = False
            .ZeroAllowed = False
        End With
    End Sub
#End Region
#Region "Common Methods"
    Friend ReadOnly Property Parent As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

#End Region
#Region "Row Access"
    ''' <summary>
    ''' Only the first row is used, and the table must hold at least one row or the indexer throws.
    ''' Every rule that reads another setting goes through this property.
    ''' </summary>
    Friend ReadOnly Property MandateSettingsRow() As dtsSELVEVELSession.tabMandateSettingsRow
        Get
            Return DirectCast(_Session.DataSet.tabMandateSettings.Rows(0), dtsSELVEVELSession.tabMandateSettingsRow)
        End Get
    End Property
#End Region
#Region "Validation"
    ''' <summary>
    ''' Walks every column of tabMandateSettings and stops at the first field that fails. If nothing
    ''' fails, the result keeps MessageID -1. A column that appears in neither list throws, so any
    ''' new column must be added to one of the Case lists here.
    ''' </summary>
    Friend Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim vr As New clsSELVEVELBase.ValidateResult

        vr.MessageID = -1
        vr.MsgParams = New String() {}
        vr.InvalidFieldName = ""
        vr.LogicObject = Me

        ' A column named in the second Case list must also have a Case in the private Validate, or
        ' that method throws ArgumentException.
        For Each c As DataColumn In _Session.DataSet.tabMandateSettings.Columns
            Select Case c.ColumnName
                ' Columns listed here are skipped entirely and get no validation.
                Case "MandateID", "MandateNo", "MandateName", "ImpersonalAccountLength", "SELVEVELFaxWordTemplateFileName", "CurrentYear", "SELVEVELFactoringTypeID",
                     "SELVEVELExportFolder", "LastImportDate", "LastImportStatus",
                     "LastExportOPDate", "LastExportOPFileName", "LastExportOPStatus",
                     "LastExportDebtorDate", "LastExportDebtorFileName", "LastExportDebtorStatus",
                     "ExcludeAccountSortierschluessel", "BookkeepingSystemID",
                     "AddisonImportFolder", "OpExportBalancesFolder", "OpExportBalancesTransitAccount",
                     "LastOPExportBalanceDate", "LastOPExportBalanceFileName", "LastOPExportBalanceStatus",
                     "LastDatevAbrechnungsNr", "DeleteOldSELVEVELExportFiles", "SELVEVELDebtorsHaveBeenRebuild", "BookStornosAlwaysAsCreditItem",
                     "IgnoreForeignCurrencies", "SetDeleteFlagIfDebtorDoesNotExist", "UseBookkeepingSystemLimit", "SELVEVELFactoringStartDate",
                     "LastExportOPPresentationListNo", "MandateNamePresentationList", "SetDueToDate",
                     "DebtorNoCutDirection", "UseDatevFields", "FinancialYearBeginMonth",
                     "DatevOPDataCategoryID", "DatevOPDataFormatVersion", "DatevDebtorsCategoryID", "DatevDebtorsFormatVersion",
                     "DatevDataPath"

                Case "DatevProgFolder",
                     "DatevExportFolder", "DatevBeraterNo", "DebtorsNoCircleStart", "DebtorsNoCircleEnd", "SELVEVELDebtorDefaultLimit", "ScontoAccount", "FitFibuOPNr",
                     "UseDebtorExport", "AutoAcceptDebtorDataChanges", "ExportOnlyDebtorsWithOP", "ExcludeAccountAnsprechpKund", "ExcludeInfoInhalt10", "IgnoreForeigNCurrencies",
                     "DatevFieldName", "DatevFieldUseMode", "DatevFieldOperator", "DatevFieldValue",
                     "FinancialYearBeginDay"
                    ' The row value is passed as its string form and goes through the same path
                    ' used for form controls.
                    vr = Validate(c.ColumnName, MandateSettingsRow.Item(c.ColumnName).ToString)
                    If vr.MessageID <> -1 Then Exit For
                ' An unlisted column is treated as a programming error rather than being silently
                ' ignored.
                Case Else
                    Throw New ApplicationException("Validierung für unbekanntes Feld " + c.ColumnName)
            End Select
        Next
        Return vr
    End Function

    ''' <summary>
    ''' Reads the current text of a TextBox or the SelectedValue of a ComboBox and validates it
    ''' under the field name derived from the control. It can also show the resulting message in an
    ''' ErrorProvider and/or a message box. Any other control type returns a result with MessageID
    ''' -1 without validating.
    ''' </summary>
    Friend Function Validate(ByVal Control As Control, ByVal ErrorProvider As ErrorProvider, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim vr As New clsSELVEVELBase.ValidateResult
        Dim ControlFound As Boolean = False
        Dim ControlValue As String = ""
        Dim FieldName As String = ""

        vr.MessageID = -1
        vr.MsgParams = New String() {}
        vr.InvalidFieldName = ""
        vr.LogicObject = Me

        If Control Is Nothing Then Throw New ArgumentException("Control wurde nicht angegeben!")
        If TypeOf (Control) Is Windows.Forms.TextBox Then
            Dim tb As TextBox = DirectCast(Control, TextBox)
            ControlFound = True
            ControlValue = tb.Text
        End If
        If TypeOf (Control) Is Windows.Forms.ComboBox Then
            Dim cb As ComboBox = DirectCast(Control, ComboBox)
            ControlFound = True
            ControlValue = ""
            ' When nothing is selected, SelectedValue is Nothing and ToString throws. The empty
            ' Catch leaves ControlValue as "", so the field is validated as empty.
            Try
                ControlValue = cb.SelectedValue.ToString
            Catch ex As Exception

            End Try
        End If

        If ControlFound Then
            FieldName = clsUniversal.GetControlDataProperty(Control)
            ' A fallback for this one combo box, whose field name GetControlDataProperty may not
            ' yield.
            If FieldName = "" AndAlso Control.Name = "ComboBoxDatevFieldName" Then FieldName = "DatevFieldName"
            If FieldName = "" Then Throw New ArgumentException("Feldname konnte nicht ermittelt werden!")

            vr = Validate(FieldName, ControlValue)
            ' Any previous error on the control is cleared before the new result is applied, so a
            ' now-valid value removes the old icon.
            If ErrorProvider IsNot Nothing Then
                ErrorProvider.SetError(Control, "")
                ErrorProvider.SetIconAlignment(Control, Windows.Forms.ErrorIconAlignment.MiddleLeft)
            End If
            ' The message text is filled with MsgParams, for example the lower and upper bound of
            ' an account range.
            If vr.MessageID >= 0 Then
                If ErrorProvider IsNot Nothing Then ErrorProvider.SetError(Control, _Messenger.Message(vr.MessageID).Text(vr.MsgParams))
                If fShowMsg Then _Messenger.Message(vr.MessageID).Show(vr.MsgParams)
            End If
        End If

        Return vr
    End Function

    ''' <summary>
    ''' Returns a fresh result for one field: MessageID -1 when valid, otherwise the ID of the first
    ''' rule broken. Cross-field checks read the other field from MandateSettingsRow, not from
    ''' unsaved form input.
    ''' </summary>
    Private Function Validate(ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult
        Dim sqlMessageID As Integer = -1
        Dim MsgParams As String() = New String() {}

        Select Case FieldName
            ' These fields are accepted without any check.
            Case "FitFibuOPNr", "UseDebtorExport", "AutoAcceptDebtorDataChanges", "ExportOnlyDebtorsWithOP", "ExcludeAccountAnsprechpKund", "ExcludeInfoInhalt10", "IgnoreForeigNCurrencies",
                "SetDeleteFlagIfDebtorDoesNotExist", "UseBookkeepingSystemLimit", "SetDueToDate",
                "DebtorNoCutDirection", "UseDatevFields", "FinancialYearBeginMonth",
                "DatevOPDataCategoryID", "DatevOPDataFormatVersion", "DatevDebtorsCategoryID", "DatevDebtorsFormatVersion",
                "DatevDataPath"

            ' The checks run in order, and each later one runs only while no error is set. The
            ' folder must exist, must contain krexport.exe, and must differ from both export
            ' folders. The comparisons are exact string matches.
            Case "DatevProgFolder"
                If Not System.IO.Directory.Exists(Value) Then sqlMessageID = 31
                If sqlMessageID = -1 AndAlso Not System.IO.File.Exists(Value + "\krexport.exe") Then sqlMessageID = 32
                If sqlMessageID = -1 AndAlso Value = MandateSettingsRow.DatevExportFolder Then sqlMessageID = 33
                If sqlMessageID = -1 AndAlso Value = MandateSettingsRow.SELVEVELExportFolder Then sqlMessageID = 34

            Case "DatevExportFolder"
                If Not System.IO.Directory.Exists(Value) Then sqlMessageID = 745
                If sqlMessageID = -1 AndAlso Value = MandateSettingsRow.DatevProgFolder Then sqlMessageID = 746
            Case "DatevBeraterNo"
                If Not _DatevBeraterNoValidator.Validate(Value) Then sqlMessageID = CInt(_DatevBeraterNoValidator.InValidateMessage)

            ' The shared validator is reset here because ScontoAccount and DebtorsNoCircleEnd
            ' leave different bounds and flags on it.
            Case "DebtorsNoCircleStart"
                _AccountValidator.GeneralMessage = 37
                _AccountValidator.LowerBound = 10000
                _AccountValidator.UpperBound = 999999999
                _AccountValidator.EmptyAllowed = False
                _AccountValidator.ZeroAllowed = False
                If Not _AccountValidator.Validate(Value) Then
                    sqlMessageID = CInt(_AccountValidator.InValidateMessage)
                    ' ReDim MsgParams(2) creates three slots, and only the first two, the bounds,
                    ' are filled.
                    ReDim MsgParams(2)
                    MsgParams(0) = _AccountValidator.LowerBound.ToString
                    MsgParams(1) = _AccountValidator.UpperBound.ToString

                ElseIf CDbl(Value) > MandateSettingsRow.DebtorsNoCircleEnd Then
                    sqlMessageID = 38
                End If

            Case "DebtorsNoCircleEnd"
                _AccountValidator.GeneralMessage = 39
                _AccountValidator.LowerBound = 10001
                _AccountValidator.UpperBound = 999999999
                _AccountValidator.EmptyAllowed = False
                _AccountValidator.ZeroAllowed = False
                If Not _AccountValidator.Validate(Value) Then
                    sqlMessageID = CInt(_AccountValidator.InValidateMessage)
                    ReDim MsgParams(2)
                    MsgParams(0) = _AccountValidator.LowerBound.ToString
                    MsgParams(1) = _AccountValidator.UpperBound.ToString
                ElseIf CDbl(Value) < MandateSettingsRow.DebtorsNoCircleStart Then
                    sqlMessageID = 40
                End If
            Case "SELVEVELDebtorDefaultLimit"
                If Not _DefaultLimitValidator.Validate(Value) Then sqlMessageID = CInt(_DefaultLimitValidator.InValidateMessage)
            Case "ScontoAccount"
                _AccountValidator.GeneralMessage = 49
                _AccountValidator.LowerBound = 0
                _AccountValidator.UpperBound = 99999999
                _AccountValidator.EmptyAllowed = False
                _AccountValidator.ZeroAllowed = True
                If Not _AccountValidator.Validate(Value) Then sqlMessageID = CInt(_AccountValidator.InValidateMessage)

            ' Validated here when a TextBox bound to CurrentYear is checked, although the
            ' table-wide Validate skips this column.
            Case "CurrentYear"
                If Not _CurrentYearValidator.Validate(Value) Then sqlMessageID = CInt(_CurrentYearValidator.InValidateMessage)
            Case "FinancialYearBeginDay"
                ' Like the account ranges, the failure message receives the bounds 1 and 31 as
                ' parameters.
                If Not _FinancialYearBeginDayValidator.Validate(Value) Then
                    sqlMessageID = Convert.ToInt32(_FinancialYearBeginDayValidator.InValidateMessage)
                    ReDim MsgParams(2)
                    MsgParams(0) = _FinancialYearBeginDayValidator.LowerBound.ToString
                    MsgParams(1) = _FinancialYearBeginDayValidator.UpperBound.ToString
                End If
            Case "DatevFieldName"
                ' A field name is required only while UseDatevFields is set, and a blank or
                ' whitespace-only value gives 792.
                If MandateSettingsRow.UseDatevFields Then
                    If Value.Trim.Length = 0 Then sqlMessageID = 792
                End If

            Case "DatevFieldUseMode"
                If MandateSettingsRow.UseDatevFields Then
                    ' The error is assumed and then cleared only for a non-empty value other than
                    ' -1. For example, "-1" keeps 794, and "2" clears it. CInt needs a numeric
                    ' string here.
                    sqlMessageID = 794
                    If Value.Trim.Length > 0 AndAlso CInt(Value) <> -1 Then sqlMessageID = -1
                End If

            Case "DatevFieldOperator"
                If MandateSettingsRow.UseDatevFields Then
                    sqlMessageID = 795
                    ' The text "nicht ausgewählt" counts as no operator chosen, just like an empty
                    ' value.
                    If Value.Trim.Length > 0 AndAlso Value.Trim <> "nicht ausgewählt" Then sqlMessageID = -1
                End If
            Case "DatevFieldValue"
                Dim RequiredOpValue As Boolean = True

                ' A value is checked only when DATEV fields are in use and an operator is chosen.
                If Not MandateSettingsRow.UseDatevFields Then RequiredOpValue = False
                If MandateSettingsRow.DatevFieldOperator = "nicht ausgewählt" Then RequiredOpValue = False
                If RequiredOpValue Then
                    Dim OpValueRequired As Boolean = False
                    Try
                        ' The operator is looked up by its text in the operator table of the
                        ' session's parent dataset. First throws InvalidOperationException when no
                        ' row matches.
                        OpValueRequired = (From e In _Datev.Parent.Parent.DataSet.tabOperatorInfos Where e.OperatorText = MandateSettingsRow.DatevFieldOperator Select e.OperatorValueRequired).First
                    Catch ex As Exception
                        ' No match leaves OpValueRequired False, so the operator is treated as
                        ' taking no value. Any other exception propagates.
                        If Not TypeOf ex Is InvalidOperationException Then Throw ex
                    End Try

                    ' The two checks cover both directions: a required value is missing (796), or
                    ' a value is given for an operator that takes none (797).
                    If OpValueRequired And Value.Trim.Length = 0 Then sqlMessageID = 796
                    If Not OpValueRequired And Value.Trim.Length > 0 Then sqlMessageID = 797
                End If

            Case Else
                Throw New ArgumentException("Feld " + FieldName + " nicht bekannt!")
        End Select
        ' InvalidFieldName is set even when the field is valid. In that case callers rely only on
        ' MessageID being -1.
        Return New clsSELVEVELBase.ValidateResult With {.MessageID = sqlMessageID, .MsgParams = MsgParams,
                                                   .InvalidFieldName = FieldName, .LogicObject = Me}

    End Function

#End Region
End Class
