' Replacement for the file-name helpers of the maker's shared library ixnoviaUniversal, the same
' as dekodiUniversal's.

Namespace ixnoviaUniversal

    ''' <summary>See dekodiUniversal.Files.</summary>
    Public NotInheritable Class Files
        Inherits dekodiUniversal.Files

        Private Sub New()
        End Sub

    End Class

End Namespace
