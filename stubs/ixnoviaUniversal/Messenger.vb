' Replacement for the Messenger of the maker's shared library ixnoviaUniversal: the same object
' as the dekodiUniversal Messenger, so one instance serves variables of both types.

Namespace ixnoviaUniversal

    ''' <summary>User messages by number; see dekodiUniversal.Messenger.</summary>
    Public Class Messenger
        Inherits dekodiUniversal.Messenger

        Public Sub New(Catalogue As System.IO.TextReader)
            MyBase.New(Catalogue)
        End Sub

    End Class

End Namespace
