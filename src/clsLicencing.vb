''' <summary>
''' Reads a customer name and number from an encrypted one-line licence file, then checks that
''' customer against an authentication web service reached through the converter given to the
''' constructor. The constructor calls ReadLicfile at once, so the customer fields and the damaged
''' flag are set before Validate can run. Validate copies the server time, product version and
''' update flags from the service reply into the read-only properties. It reports each licence
''' problem by throwing one of the nested exception types. CurrentServerDateTime throws until
''' Validate has stored a server time, and IsValid is reset at the start of every Validate call.
''' </summary>
Friend Class clsLicencing
    Implements IDisposable

    ''' <summary>
    ''' File name looked for first in the application directory and then in the converter's data
    ''' path.
    ''' </summary>
    Friend Const SELVEVELLicFileName As String = "SELVEVEL.LIC"
    Friend Const SELVEVELLicFileNameBackup As String = "SELVEVEL_OLD.LIC"

    Private _Converter As clsSELVEVELBase = Nothing
    Private _DisposedValue As Boolean = False

    Private _CustomerNo As Integer = 0
    Private _CustomerName As String = ""
    Private _CurrentServerDateTime As Date
    Private _CurrentProductVersion As String
    Private _CurrentProductVersionDate As Date
    Private _UpdateIsPossible As Boolean
    Private _LastSupportedProductVersion As String
    Private _LastSupportedProductVersionDate As Date
    Private _UpdateIsNecessary As Boolean
    Private _UpdateIsImpossible As Boolean
    Private _LicenceIsToIgnore As Boolean = False
    Private _LicenceIsValid As Boolean = False
    ''' <summary>
    ''' Starts True, but ReadLicfile runs in the constructor, sets it False and sets it True again
    ''' only when reading or parsing throws. When no customer number is known, Validate uses it to
    ''' choose between LicenceFileDamagedException and NoLicInfoAvailableException.
    ''' </summary>
    Private _LicFileIsDamaged As Boolean = True


    Friend Class NoLicInfoAvailableException

        Inherits ApplicationException

    End Class

    Friend Class WebAuthentificationException

        Inherits ApplicationException

        Friend Sub New(ByVal Message As String)

            MyBase.New(Message)

        End Sub

    End Class

    Friend Class UnknownCustomerException

        Inherits ApplicationException

    End Class

    Friend Class LicenceFileDamagedException

        Inherits ApplicationException

    End Class

    ''' <summary>
    ''' Thrown by Validate with the service's ValidToDate after the customer was accepted, so
    ''' IsValid is already True when this arrives.
    ''' </summary>
    Friend Class LicenceDateExceededException

        Inherits ApplicationException

        Private _ExperationDate As Date

        Friend Sub New(ByVal ExpirationDate As Date)

            _ExperationDate = ExpirationDate

        End Sub

        Friend ReadOnly Property ExpirationDate() As Date
            Get

                Return _ExperationDate

            End Get
        End Property

    End Class

    ''' <summary>
    ''' Carries the normalised version string from Validate, which is empty when the service sent no
    ''' ValidToVersion.
    ''' </summary>
    Friend Class LicenceVersionExceededException

        Inherits ApplicationException

        Private _ExpirationVersion As String

        Friend Sub New(ByVal ExpirationVersion As String)

            _ExpirationVersion = ExpirationVersion

        End Sub

        Friend ReadOnly Property ExpirationVersion() As String
            Get

                Return _ExpirationVersion

            End Get
        End Property

    End Class

    Friend ReadOnly Property CustomerNo() As Integer
        Get

            Return _CustomerNo

        End Get
    End Property

    Friend ReadOnly Property CustomerName() As String
        Get

            Return _CustomerName

        End Get
    End Property

    Friend ReadOnly Property CurrentServerDateTime() As Date
        Get

            ' A Date field that was never assigned equals Nothing (Date.MinValue), which marks the
            ' not-yet-authenticated state; the message says the licence has not yet been properly
            ' authenticated.
            If _CurrentServerDateTime = Nothing Then

                Throw New ApplicationException("Lizenz wurde noch nicht ordnungsgemäß authentifiziert.")

            End If

            Return _CurrentServerDateTime

        End Get
    End Property

    Friend ReadOnly Property CurrentProductVersion() As String
        Get

            Return _CurrentProductVersion

        End Get
    End Property

    Friend ReadOnly Property CurrentProductVersionDate() As Date
        Get

            Return _CurrentProductVersionDate

        End Get
    End Property

    Friend ReadOnly Property UpdateIsPossible() As Boolean
        Get

            Return _UpdateIsPossible

        End Get
    End Property

    Friend ReadOnly Property LastSupportedProductVersion() As String
        Get

            Return _LastSupportedProductVersion

        End Get
    End Property

    Friend ReadOnly Property LastSupportedProductVersionDate() As Date
        Get

            Return _LastSupportedProductVersionDate

        End Get
    End Property

    Friend ReadOnly Property UpdateIsNecessary() As Boolean
        Get

            Return _UpdateIsNecessary

        End Get
    End Property

    Friend ReadOnly Property UpdateIsImpossible() As Boolean
        Get

            Return _UpdateIsImpossible

        End Get
    End Property

    Friend Property IsToIgnore() As Boolean
        Get

            Return _LicenceIsToIgnore

        End Get
        Set(ByVal value As Boolean)

            _LicenceIsToIgnore = value

        End Set
    End Property

    Friend ReadOnly Property IsValid() As Boolean
        Get

            Return _LicenceIsValid

        End Get
    End Property

    ''' <summary>
    ''' The converter must already provide DataPath and CSSLayer, because ReadLicfile uses both
    ''' during construction; Validate later uses its WebServices.
    ''' </summary>
    Friend Sub New(ByVal Converter As clsSELVEVELBase)

        _Converter = Converter

        ReadLicfile()

    End Sub

    ''' <summary>
    ''' Throws before any network call when no customer number was read. Returns the limits only
    ''' when the service knows the customer and neither the date nor the version limit is exceeded;
    ''' every other outcome is one of the nested exceptions.
    ''' </summary>
    Friend Function Validate() As ValidateResult

        Dim dtLimitDate As Date
        Dim strLimitVersion As String

        strLimitVersion = ""

        Dim resValidate As ValidateResult

        ' Both dates start as the default Date value and the version as empty; they are replaced
        ' only at the end, on success.
        resValidate.LimitDate = dtLimitDate
        resValidate.ServerDateDateTime = dtLimitDate
        resValidate.LimitVersion = ""

        If CustomerNo <= 0 Then

            If _LicFileIsDamaged Then

                Throw New LicenceFileDamagedException

            Else

                Throw New NoLicInfoAvailableException

            End If

        End If

        ' Cleared first so a failed call leaves IsValid False; it becomes True only after the
        ' unknown-customer check, and it stays True when the date or version limit throws
        ' afterwards.
        _LicenceIsValid = False

        If _CustomerNo > 0 Then

            With _Converter

                '##############################################################
                ' Kunden authentifizieren.

                Dim resAuth As dekodiUniversal.Web.WebServices.AuthentificateCustomerResult

                Try

                    ' Any exception in this block is rethrown as WebAuthentificationException
                    ' carrying only the original message. This includes a NullReferenceException
                    ' from Trim when ValidToVersion is Nothing, and the inner exception is not
                    ' kept.
                    resAuth = .WebServices.AuthentificateCustomer()

                    _CurrentServerDateTime = resAuth.ServerDateTime
                    _CurrentProductVersion = resAuth.CurrentProductVersion
                    _CurrentProductVersionDate = resAuth.CurrentProductVersionDate
                    _UpdateIsPossible = resAuth.UpdateIsPossible
                    _LastSupportedProductVersion = resAuth.LastSupportedProductVersion
                    _LastSupportedProductVersionDate = resAuth.LastSupportedProductVersionDate
                    _UpdateIsNecessary = resAuth.UpdateIsNecessary
                    _UpdateIsImpossible = resAuth.UpdateIsImpossible

                    If resAuth.ValidToVersion.Trim.Length > 0 Then

                        ' Round trip through the library's version conversion, so the same
                        ' normalised text goes into both the exception and the result.
                        strLimitVersion = dekodiUniversal.Versioning.ConvertVersionToString(dekodiUniversal.Versioning.ConvertStringToVersion(resAuth.ValidToVersion))

                    End If

                Catch ex As Exception

                    Throw New WebAuthentificationException(ex.Message)

                End Try

                ' Checked before IsValid is set, so an unknown customer leaves it False.
                If resAuth.UnKnown Then Throw New UnknownCustomerException

                _LicenceIsValid = True

                ' The date limit is checked first; when both limits are exceeded, callers see only
                ' LicenceDateExceededException.
                If resAuth.ValidToDateExceeded Then Throw New LicenceDateExceededException(resAuth.ValidToDate)
                If resAuth.ValidToVersionExceeded Then Throw New LicenceVersionExceededException(strLimitVersion)

                resValidate.LimitDate = resAuth.ValidToDate
                resValidate.LimitVersion = strLimitVersion
                resValidate.ServerDateDateTime = resAuth.ServerDateTime

            End With
        Else

            Throw New NoLicInfoAvailableException

        End If

        Return resValidate

    End Function

    ''' <summary>
    ''' Can be called again to reload; it clears the customer fields first. It reads only the first
    ''' line of the first file found, in the application directory and then in the converter's
    ''' DataPath, and stops at the first non-empty line.
    ''' </summary>
    Friend Sub ReadLicfile()

        ' Einlesen der LIC-Datei.

        Dim srFile As System.IO.StreamReader = Nothing

        _CustomerName = ""
        _CustomerNo = 0

        _LicFileIsDamaged = False

        Try

            Dim intIndex As Integer = 0
            Dim strLicFilename As String = ""
            Dim strInfo As String = ""

            For intIndex = 0 To 1

                Select Case intIndex

                    Case 0

                        strLicFilename = My.Application.Info.DirectoryPath & "\" & clsLicencing.SELVEVELLicFileName

                    Case 1

                        strLicFilename = _Converter.DataPath & "\" & clsLicencing.SELVEVELLicFileName

                End Select

                If System.IO.File.Exists(strLicFilename) Then

                    srFile = New System.IO.StreamReader(strLicFilename)

                    strInfo = srFile.ReadLine()

                    'Datei wieder schließen, da ansonsten bei erneutem Zugriff die Datei nicht gefunden wird.
                    srFile.Close()
                    srFile.Dispose()

                End If

                ' VB string comparison treats Nothing, which ReadLine returns for an empty file,
                ' as equal to "", so an empty or missing first file lets the loop try the data
                ' path.
                If strInfo <> "" Then

                    Exit For

                End If

            Next

            If strInfo IsNot Nothing Then

                If strInfo.Trim.Length > 0 Then

                    ' Decrypted with the converter's CSSLayer, the text must hold exactly two
                    ' fields split by one semicolon. For example, "Sample";4711 yields the name
                    ' Sample with its quotes removed and customer number 4711.
                    strInfo = dekodiUniversal.Strings.DecryptString(_Converter.CSSLayer, strInfo)

                    Dim arrInfoParts() As String = strInfo.Split(Convert.ToChar(";"))

                    ' Any other field count leaves the number at 0 without marking the file
                    ' damaged, so Validate throws NoLicInfoAvailableException. A non-numeric
                    ' second field makes Convert.ToInt32 throw, which lands in the catch below.
                    If arrInfoParts.Length = 2 Then

                        _CustomerName = arrInfoParts(0).Replace(Chr(34), "")
                        _CustomerNo = Convert.ToInt32(arrInfoParts(1))

                    End If

                End If

            End If

        Catch ex As Exception

            ' Every failure in reading, decrypting or parsing ends here and clears the customer
            ' fields, so no partly read customer data remains.
            _LicFileIsDamaged = True

            If srFile IsNot Nothing Then

                srFile.Close()
                srFile.Dispose()

            End If

            _CustomerName = ""
            _CustomerNo = 0

        End Try

    End Sub

    ''' <summary>
    ''' Only records disposal; the converter passed to the constructor is not disposed here, so it
    ''' stays with whoever created it.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not _DisposedValue Then

        End If

        _DisposedValue = True

    End Sub

    ' Dieser Code wurde von Visual Basic bereitgestellt, um das richtige Muster zu implementieren, damit das disponierbare Objekt
    ' ordnungsgemäß verworfen werden kann.
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

        GC.SuppressFinalize(Me)

    End Sub

    Friend Structure IsBetaCustomerResult

        Dim IsBetaCustomer As Boolean
        Dim MaxMandates As Integer

    End Structure

    ''' <summary>
    ''' Filled by a successful Validate with the service's ValidToDate, the normalised version limit
    ''' and the server time.
    ''' </summary>
    Friend Structure ValidateResult

        Dim LimitDate As Date
        Dim LimitVersion As String
        Dim ServerDateDateTime As Date

    End Structure

End Class
