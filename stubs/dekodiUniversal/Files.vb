' Replacement for the file-name helpers of the maker's shared library dekodiUniversal.

Namespace dekodiUniversal

    Public Class Files

        Protected Sub New()
        End Sub

        ''' <summary>Name and extension of a file path.</summary>
        Public Structure SplitFileNameResult
            ''' <summary>The name without folder and extension, e.g. "OP_01022024".</summary>
            Public FileName As String
            ''' <summary>The extension with its dot, e.g. ".txt"; "" when there is none.</summary>
            Public Extension As String
        End Structure

        ''' <summary>Splits a path into the file name without extension and the extension.</summary>
        Public Shared Function SplitFileName(FullPath As String) As SplitFileNameResult
            Dim Result As SplitFileNameResult
            Result.FileName = System.IO.Path.GetFileNameWithoutExtension(FullPath)
            Result.Extension = System.IO.Path.GetExtension(FullPath)
            Return Result
        End Function

    End Class

End Namespace
