' Replacement for the date helpers of the maker's shared library dekodiUniversal (only SqlDate).
' The name hides System.DateTime where this type is imported, so it holds no other member.
Imports System.Globalization

Namespace dekodiUniversal

    Public NotInheritable Class DateTime

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The date as a literal for DataView filters and DataColumn expressions, delimiters
        ''' included: #MM/dd/yyyy#, or #MM/dd/yyyy HH:mm:ss# with WithTime. SqlDate(Nothing, False)
        ''' is #01/01/0001#.
        ''' </summary>
        Public Shared Function SqlDate(Value As Date, WithTime As Boolean) As String
            Return "#" & Value.ToString(If(WithTime, "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy"), CultureInfo.InvariantCulture) & "#"
        End Function

    End Class

End Namespace
