' Encrypt is the only entry point: it encodes the text as UTF-8, encrypts it once with AES using
' the shared key, and returns the ciphertext as Base64.
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.LORVAVEX.EVRERA.BusinessLayer
    ''' <summary>Encrypts the credentials sent to the licence service (AES, Base64 text).</summary>
    Public Class CLS_Encryption
        ''' <summary>
        ''' SHA-256 gives 32 bytes, so AES runs with a 256-bit key; the hash is computed once, when
        ''' the class is first used.
        ''' </summary>
        Private Shared ReadOnly Key As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("LORVAVEX.EVRERA"))

        Public Shared Function Encrypt(ByVal Text As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = Key
                aes.IV = New Byte(15) {}
                Dim data As Byte() = Encoding.UTF8.GetBytes(Text)
                Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function
    End Class
End Namespace
