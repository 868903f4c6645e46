Imports System.Security.Cryptography

Public Class clsCriptDes3

    ' Triple DES keyed from the MD5 hash of key. Encrypting gives one line of Base64 text;
    ' decrypting gives back the text, or "" for anything this class did not encrypt.
    Public Shared Function CryptDesStrs(ByVal str As String, ByVal encrypt As Boolean, ByVal key As String) As String
        Try
            Using md5 As New MD5CryptoServiceProvider(), des As New TripleDESCryptoServiceProvider()
                Dim hash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(key))
                des.Key = hash
                ReDim Preserve hash(7)
                des.IV = hash
                If encrypt Then
                    Dim data As Byte() = Encoding.UTF8.GetBytes(str)
                    Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
                End If
                Dim cipher As Byte() = Convert.FromBase64String(str)
                Return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(cipher, 0, cipher.Length))
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
