Imports System.Security.Cryptography
Imports System.Text

Namespace Global.Pelvera.Windows.Application.Text

    ''' <summary>AES with a key derived from a pass phrase and salt (PasswordDeriveBytes, SHA1); text in, Base64 out.</summary>
    Public Class Cryptographer

        ''' <summary>
        ''' Both directions build their cipher here, so decrypting needs exactly the five values
        ''' used to encrypt.
        ''' </summary>
        Private Shared Function CreateAes(ByVal passPhrase As String, ByVal salt As String, ByVal iterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As RijndaelManaged
            ' The salt is taken as ASCII bytes; SHA1 and the iteration count drive the key
            ' derivation.
            Dim key As New PasswordDeriveBytes(passPhrase, Encoding.ASCII.GetBytes(salt), "SHA1", iterations)
            ' keySize is in bits, so 256 gives 32 key bytes. initVector must be 16 ASCII
            ' characters to fill the 128-bit block, or setting IV throws. Padding stays at the
            ' default, PKCS7.
            Return New RijndaelManaged With {.Mode = CipherMode.CBC, .Key = key.GetBytes(keySize \ 8), .IV = Encoding.ASCII.GetBytes(initVector)}
        End Function

        Public Shared Function AesEncrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal salt As String, ByVal iterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
            Using aes As RijndaelManaged = CreateAes(passPhrase, salt, iterations, initVector, keySize), enc As ICryptoTransform = aes.CreateEncryptor()
                Dim data() As Byte = Encoding.UTF8.GetBytes(plainText)
                ' The text is encoded as UTF-8, encrypted in one block call, and returned as
                ' Base64.
                Return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Public Shared Function AesDecrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal salt As String, ByVal iterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
            Using aes As RijndaelManaged = CreateAes(passPhrase, salt, iterations, initVector, keySize), dec As ICryptoTransform = aes.CreateDecryptor()
                Dim data() As Byte = Convert.FromBase64String(cipherText)
                ' Bad Base64, wrong parameters or a padding mismatch throw to the caller; nothing
                ' is caught here.
                Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

    End Class

End Namespace
