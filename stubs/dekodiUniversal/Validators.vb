' Replacement for the validators of the maker's shared library dekodiUniversal: checks of entered
' values that report the caller's message number when the value is invalid.
Imports System.Globalization
Imports System.IO

Namespace dekodiUniversal.Validators

    ''' <summary>
    ''' Base of the validators. Validate checks a value; after a failed check InValidateMessage
    ''' holds GeneralMessage, the number of the message that describes the error.
    ''' </summary>
    Public MustInherit Class Validator

        Protected ReadOnly _Name As String

        ''' <summary>Name of the checked value, e.g. "Konten".</summary>
        Public Sub New(Name As String)
            _Name = Name
        End Sub

        ''' <summary>Message number reported when the value is invalid.</summary>
        Public Property GeneralMessage As Integer

        ''' <summary>
        ''' Message number of the last failed check (GeneralMessage), or -1 after a passed one.
        ''' </summary>
        Public ReadOnly Property InValidateMessage As Integer
            Get
                Return _InValidateMessage
            End Get
        End Property
        Private _InValidateMessage As Integer = -1

        ''' <summary>When True, an empty or blank value is valid.</summary>
        Public Property EmptyAllowed As Boolean

        ''' <summary>
        ''' Checks the value (Nothing and DBNull count as empty) and sets InValidateMessage.
        ''' </summary>
        Public Function Validate(Value As Object) As Boolean
            Dim ValueText As String = ""
            If Value IsNot Nothing AndAlso Not Convert.IsDBNull(Value) Then ValueText = Value.ToString
            Dim Valid As Boolean
            If ValueText.Trim.Length = 0 Then
                Valid = EmptyAllowed
            Else
                Valid = IsValid(ValueText)
            End If
            _InValidateMessage = If(Valid, -1, GeneralMessage)
            Return Valid
        End Function

        ''' <summary>Checks a value that is not empty.</summary>
        Protected MustOverride Function IsValid(ValueText As String) As Boolean

    End Class

    ''' <summary>
    ''' A whole number of BasicType between LowerBound and UpperBound. Zero is valid exactly when
    ''' ZeroAllowed is set, even outside the bounds (bounds 1000 to 9999999 with ZeroAllowed accept
    ''' 0 or 1000 to 9999999).
    ''' </summary>
    Public Class IntegerValidator
        Inherits Validator

        Public Sub New(Name As String)
            MyBase.New(Name)
        End Sub

        ''' <summary>Type the value must fit, e.g. GetType(Integer).</summary>
        Public Property BasicType As System.Type = GetType(Integer)

        Public Property LowerBound As Long

        Public Property UpperBound As Long

        ''' <summary>When True, 0 is valid whatever the bounds.</summary>
        Public Property ZeroAllowed As Boolean

        Protected Overrides Function IsValid(ValueText As String) As Boolean
            Dim Number As Long
            If Not Long.TryParse(ValueText.Trim, NumberStyles.Integer, CultureInfo.CurrentCulture, Number) Then Return False
            If BasicType Is GetType(Integer) AndAlso (Number < Integer.MinValue OrElse Number > Integer.MaxValue) Then Return False
            If Number = 0 Then Return ZeroAllowed
            Return Number >= LowerBound AndAlso Number <= UpperBound
        End Function

    End Class

    ''' <summary>
    ''' A text of MinLength to MaxLength characters, each one of AllowedChars (when given).
    ''' </summary>
    Public Class StringValidator
        Inherits Validator

        Public Sub New(Name As String)
            MyBase.New(Name)
        End Sub

        ''' <summary>The characters the text may consist of; Nothing allows every character.</summary>
        Public Property AllowedChars As Char()

        ''' <summary>When False, the text "0" is invalid.</summary>
        Public Property ZeroAllowed As Boolean

        Public Property MinLength As Integer

        Public Property MaxLength As Integer = Integer.MaxValue

        Protected Overrides Function IsValid(ValueText As String) As Boolean
            If ValueText.Length < MinLength OrElse ValueText.Length > MaxLength Then Return False
            If ValueText = "0" AndAlso Not ZeroAllowed Then Return False
            If AllowedChars IsNot Nothing Then
                For Each c As Char In ValueText
                    If Array.IndexOf(AllowedChars, c) < 0 Then Return False
                Next
            End If
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The path of an existing folder.
    ''' </summary>
    Public Class PathValidator
        Inherits Validator

        Public Sub New(Name As String)
            MyBase.New(Name)
        End Sub

        Protected Overrides Function IsValid(ValueText As String) As Boolean
            Return Directory.Exists(ValueText)
        End Function

    End Class

End Namespace
