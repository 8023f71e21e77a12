' Stand-in for the maker's licence server client in dekodiUniversal. There is no server: every
' authentication is refused, so no licence is ever confirmed.

Namespace dekodiUniversal.Web

    ''' <summary>
    ''' The licence server. The connection settings are kept but there is no server to reach:
    ''' AuthentificateCustomer always refuses.
    ''' </summary>
    Public Class WebServices

        ''' <summary>What the server answers for a customer.</summary>
        Public Structure AuthentificateCustomerResult
            Public ServerDateTime As Date
            Public CurrentProductVersion As String
            Public CurrentProductVersionDate As Date
            Public UpdateIsPossible As Boolean
            Public LastSupportedProductVersion As String
            Public LastSupportedProductVersionDate As Date
            Public UpdateIsNecessary As Boolean
            Public UpdateIsImpossible As Boolean
            Public ValidToVersion As String
            Public UnKnown As Boolean
            Public ValidToDateExceeded As Boolean
            Public ValidToDate As Date
            Public ValidToVersionExceeded As Boolean
        End Structure

        ''' <summary>Customer number to authenticate.</summary>
        Public Property CustomerNo As Integer

        ''' <summary>Time-out of a call in milliseconds.</summary>
        Public Property Timeout As Integer

        Public Property ProxyIP As String = ""

        Public Property ProxyPort As Integer

        Public Property ProxyUserName As String = ""

        Public Property ProxyPassword As String = ""

        ''' <summary>
        ''' Authenticates the customer at the licence server. Always throws a WebException: this
        ''' stand-in has no server and confirms no licence.
        ''' </summary>
        Public Function AuthentificateCustomer() As AuthentificateCustomerResult
            Throw New System.Net.WebException("Der Lizenzserver ist nicht erreichbar; die Lizenz kann nicht bestätigt werden.")
        End Function

    End Class

End Namespace
