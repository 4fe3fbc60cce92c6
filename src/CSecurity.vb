''' <summary>
''' Encrypts and decrypts text with DES using the instance key and a fixed 8-byte IV that both
''' directions share. The public wrappers pass the protected key to private workers, which run the
''' bytes through a CryptoStream into a MemoryStream. Ciphertext travels as Base64 of the encrypted
''' UTF-8 bytes, so decryption works only with the same key and IV used to encrypt.
''' </summary>
Public Class CSecurity
    Protected key As String = "YOUR_KEY"
    Public Function encryptString(ByVal strtext As String) As String
        Return Encrypt(strtext, Me.key)
    End Function

    Public Function decryptString(ByVal strtext As String) As String
        Return Decrypt(strtext, Me.key)
    End Function

    Private Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim byKey() As Byte = {}
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        Try
            ' Only the first 8 characters of the key are taken; DES needs exactly 8 key bytes, so
            ' a key whose UTF-8 form is another length makes CreateEncryptor throw.
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, 8))

            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(strText)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, des.CreateEncryptor(byKey, IV), System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock pads and writes the last block; without it the final partial block
            ' never reaches the MemoryStream.
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
            ' On any failure the exception message is returned in place of ciphertext, so callers
            ' get a string either way.
            Return ex.Message
        End Try
    End Function

    Private Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        Dim byKey() As Byte = {}
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        Dim inputByteArray(strText.Length) As Byte
        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
            ' Input must be Base64 as produced by Encrypt; other text throws FormatException and
            ' its message is returned.
            inputByteArray = Convert.FromBase64String(strText)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, des.CreateDecryptor(byKey, IV), System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Return encoding.GetString(ms.ToArray())
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
