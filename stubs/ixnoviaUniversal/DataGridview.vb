' Replacement for the grid control of the maker's shared library ixnoviaUniversal, the same as
' dekodiUniversal's.

Namespace ixnoviaUniversal

    ''' <summary>See dekodiUniversal.DataGridview.</summary>
    Public Class DataGridview
        Inherits dekodiUniversal.DataGridview

    End Class

End Namespace
