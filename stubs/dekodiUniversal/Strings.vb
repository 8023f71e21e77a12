' Replacement for the string helpers of the maker's shared library dekodiUniversal (only the
' decryption of the licence line). Nothing here encrypts.
Imports System.Security.Cryptography
Imports System.Text

Namespace dekodiUniversal

    Public NotInheritable Class Strings

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Decrypts a Base64 text made of a 16-byte IV followed by the AES-256-CBC cipher text
        ''' (PKCS7 padding). The key is the SHA-256 hash of the UTF-8 key string; the plain text is
        ''' UTF-8. Throws when the text is not Base64 or does not decrypt with this key.
        ''' </summary>
        Public Shared Function DecryptString(Key As String, Text As String) As String
            Dim Data() As Byte = Convert.FromBase64String(Text.Trim)
            If Data.Length <= 16 Then Throw New CryptographicException("Der verschlüsselte Text ist zu kurz.")
            Using Sha As SHA256 = SHA256.Create(), Cipher As Aes = Aes.Create()
                Cipher.Key = Sha.ComputeHash(Encoding.UTF8.GetBytes(Key))
                Cipher.IV = Data.Take(16).ToArray
                Cipher.Mode = CipherMode.CBC
                Cipher.Padding = PaddingMode.PKCS7
                Using Decryptor As ICryptoTransform = Cipher.CreateDecryptor()
                    Dim Plain() As Byte = Decryptor.TransformFinalBlock(Data, 16, Data.Length - 16)
                    Return Encoding.UTF8.GetString(Plain)
                End Using
            End Using
        End Function

    End Class

End Namespace
