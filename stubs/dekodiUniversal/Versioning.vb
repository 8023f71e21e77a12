' Replacement for the version helpers of the maker's shared library dekodiUniversal.

Namespace dekodiUniversal

    Public NotInheritable Class Versioning

        Private Sub New()
        End Sub

        ''' <summary>Parses a version such as "18.3.1"; throws for any other text.</summary>
        Public Shared Function ConvertStringToVersion(Value As String) As Version
            Return New Version(Value.Trim)
        End Function

        ''' <summary>The version in its usual form, e.g. "18.3.1".</summary>
        Public Shared Function ConvertVersionToString(Value As Version) As String
            Return Value.ToString
        End Function

    End Class

End Namespace
