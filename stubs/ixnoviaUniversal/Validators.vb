' Replacement for the validators of the maker's shared library ixnoviaUniversal (only the
' IntegerValidator, the same as dekodiUniversal's).

Namespace ixnoviaUniversal.Validators

    ''' <summary>See dekodiUniversal.Validators.IntegerValidator.</summary>
    Public Class IntegerValidator
        Inherits dekodiUniversal.Validators.IntegerValidator

        Public Sub New(Name As String)
            MyBase.New(Name)
        End Sub

    End Class

End Namespace
