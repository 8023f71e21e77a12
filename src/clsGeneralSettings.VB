Option Explicit On


Imports dekodiUniversal


Imports dekodiUniversal.Validators

Friend Class clsGeneralSettings
    Implements IDisposable

    Private _Converter As clsSELVEVELBase = Nothing
    Private _Messenger As dekodiUniversal.Messenger = Nothing

    Private _DekodiTimeoutValidator As IntegerValidator = Nothing
    Private _DekodiProxyPortValidator As IntegerValidator = Nothing

    Friend Sub New(ByVal Converter As clsSELVEVELBase)
        _Converter = Converter
        _Messenger = Converter.Messenger


        _DekodiTimeoutValidator = New IntegerValidator("TimeOut")
        With _DekodiTimeoutValidator
            .BasicType = GetType(Integer)
            .GeneralMessage = 735
            .LowerBound = 10
            .UpperBound = 600000
            .EmptyAllowed = False
            .ZeroAllowed = False
        End With

        _DekodiProxyPortValidator = New IntegerValidator("ProxyPort")
        With _DekodiProxyPortValidator
            .BasicType = GetType(Integer)
            .GeneralMessage = 736
            .LowerBound = 0
            .UpperBound = 65535
            .EmptyAllowed = False
            .ZeroAllowed = True
        End With

    End Sub

    Friend ReadOnly Property Parent() As clsSELVEVELBase
        Get
            Return _Converter
        End Get
    End Property

    Friend Property ASPMode() As Boolean
        Get
            Return GeneralSettingsRow.ASPMode
        End Get
        Set(ByVal Value As Boolean)
            GeneralSettingsRow.ASPMode = Value
            If Value = True Then
                GeneralSettingsRow.ActivateASPModeFromStart = True
            End If
            GeneralSettingsRow.AcceptChanges()

            If Value = True Then
                _Converter.OnASPModusActivated()
            Else
                _Converter.OnASPModusDeactivated()
            End If
        End Set
    End Property

    Friend ReadOnly Property GeneralSettingsRow() As dtsSELVEVELBase.tabGeneralSettingsRow
        Get
            Return CType(_Converter.DataSet.tabGeneralSettings.Rows(0), dtsSELVEVELBase.tabGeneralSettingsRow)
        End Get
    End Property

    Friend Overloads Function Validate(ByVal Level As clsSELVEVELBase.ValdiationLevels) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.InvalidFieldName = ""
        Res.LogicObject = Me

        For Each e As DataColumn In _Converter.DataSet.tabGeneralSettings.Columns
            Res = Validate(e.ColumnName, GeneralSettingsRow(e.ColumnName).ToString)
            If Res.MessageID <> -1 Then Exit For
        Next

        Return Res
    End Function

    Friend Overloads Function Validate(ByVal Control As Control, ByVal ErrorProvider As ErrorProvider, ByVal fShowMsg As Boolean) As clsSELVEVELBase.ValidateResult
        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = -1
        Res.MsgParams = New String() {}
        Res.InvalidFieldName = ""
        Res.LogicObject = Me

        Dim ControlType As Boolean = False
        Dim ControlValue As String = ""
        Dim fValidate As Integer = 1
        Dim sFieldName As String = ""

        If Control Is Nothing Then Throw New ArgumentException("Control wurde nicht angegeben!")

        If TypeOf Control Is TextBox Then

            Dim txt As TextBox = CType(Control, TextBox)

            ControlType = True
            ControlValue = txt.Text

        End If


        If ControlType = False Then
            Throw New ArgumentException("Control wird nicht unterstützt!")
        End If

        sFieldName = clsUniversal.GetControlDataProperty(Control)
        If sFieldName = "" Then
            Throw New ArgumentException("Feldname konnte nicht ermittelt werden!")
        End If

        If fValidate Then

            Res = Validate(sFieldName, ControlValue)

            If Not ErrorProvider Is Nothing Then
                ErrorProvider.SetError(Control, "")
                ErrorProvider.SetIconAlignment(Control, ErrorIconAlignment.MiddleLeft)
            End If

            If Res.MessageID >= 0 Then
                If Not ErrorProvider Is Nothing Then
                    ErrorProvider.SetError(Control, _Converter.Messenger.Message(Res.MessageID).Text(Res.MsgParams))
                End If


                If fShowMsg Then
                    _Messenger.Message(Res.MessageID).Show(Res.MsgParams)
                End If
            End If

        End If

        Return Res
    End Function

    Private Overloads Function Validate(ByVal FieldName As String, ByVal Value As String) As clsSELVEVELBase.ValidateResult
        Dim MsgID As Integer = -1
        Dim MsgParams As String() = New String() {}

        Select Case FieldName
            Case "dekodiWebServicesTimeout"
                If _DekodiTimeoutValidator.Validate(Value) = False Then
                    MsgID = Convert.ToInt32(_DekodiTimeoutValidator.InValidateMessage)
                End If

            Case "ProxyIP"
                '-- nicht mehr geprüft

            Case "ProxyPort"
                If _DekodiProxyPortValidator.Validate(Value) = False Then
                    MsgID = Convert.ToInt32(_DekodiProxyPortValidator.InValidateMessage)
                End If

            Case "ProxyUserName"
                'wenn Username angegeben -> ProxyIP muss angegeben sein
                If GeneralSettingsRow.ProxyIP.Trim.Length = 0 Then
                    If Value.Trim.Length > 0 Then
                        MsgID = 737
                    End If
                End If

            Case "ProxyPassword"
                'wenn Password angegeben -> Username muss angegeben sein
                If GeneralSettingsRow.ProxyUserName.Trim.Length = 0 Then
                    If Value.Trim.Length > 0 Then
                        MsgID = 738
                    End If
                End If

            Case "ASPMode", "ActivateASPModeFromStart", "MaximumAttempts"

            Case Else
                Throw New ArgumentException("Feld " & FieldName & " nicht bekannt!")
        End Select

        Dim Res As New clsSELVEVELBase.ValidateResult
        Res.MessageID = MsgID
        Res.MsgParams = MsgParams
        Res.InvalidFieldName = FieldName
        Res.LogicObject = Me

        Return Res
    End Function

#Region "IDisposable Support"
    Private _DisposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _DisposedValue Then

        End If
        _DisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'Region " IDisposable Support "


#End Region
End Class
