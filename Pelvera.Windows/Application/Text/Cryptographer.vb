Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Pelvera.Windows.Application.Text
    ''' <summary>
    ''' AES (CBC) with a key derived from a pass phrase and salt (PBKDF2). The cipher text is Base64.
    ''' </summary>
    Public NotInheritable Class Cryptographer

        Private Sub New()
        End Sub

        Public Shared Function AesEncrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
            ' Encryption and decryption build the cipher the same way, so text only decrypts with
            ' the same pass phrase, salt, iterations, IV and key size.
            Using aes As Aes = CreateAes(passPhrase, saltValue, passwordIterations, initVector, keySize)
                Using encryptor As ICryptoTransform = aes.CreateEncryptor()
                    Dim plainBytes As Byte() = Encoding.UTF8.GetBytes(plainText)
                    ' The output is the UTF-8 byte count rounded up to the next 16-byte block,
                    ' always with at least one padding byte, then Base64 encoded. For example, 5
                    ' bytes give 16 and 16 bytes give 32.
                    Return Convert.ToBase64String(encryptor.TransformFinalBlock(plainBytes, 0, plainBytes.Length))
                End Using
            End Using
        End Function

        Public Shared Function AesDecrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
            Using aes As Aes = CreateAes(passPhrase, saltValue, passwordIterations, initVector, keySize)
                Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                    ' Invalid Base64 fails here with a format error. A key or IV that differs from
                    ' the one used to encrypt usually fails on the padding check rather than
                    ' returning text.
                    Dim cipherBytes As Byte() = Convert.FromBase64String(cipherText)
                    Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length))
                End Using
            End Using
        End Function

        Private Shared Function CreateAes(ByVal passPhrase As String, ByVal saltValue As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As Aes
            Dim aes As Aes = Aes.Create()
            ' The salt is the ASCII bytes of saltValue, and Rfc2898DeriveBytes requires at least 8
            ' of them. This constructor uses SHA-1 for PBKDF2.
            Using keyBytes As New Rfc2898DeriveBytes(passPhrase, Encoding.ASCII.GetBytes(saltValue), passwordIterations)
                ' KeySize must be one that AES accepts (128, 192 or 256), and keySize \ 8 bytes
                ' are drawn from PBKDF2. For example, 256 gives 32.
                aes.KeySize = keySize
                aes.Key = keyBytes.GetBytes(keySize \ 8)
            End Using
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            ' The IV setter needs exactly 16 bytes, so initVector must be 16 ASCII characters or
            ' this throws.
            aes.IV = Encoding.ASCII.GetBytes(initVector)
            Return aes
        End Function
    End Class
End Namespace
