''' <summary>
''' A symmetric cipher keyed by a string: AES with the key and IV drawn from the key string, the
''' output in Base64 so that it travels as text.
''' </summary>
Public Class ClsEncrypt

    Public Function EncryptData(ByVal text As String, ByVal key As String) As String
        Using cipher As Aes = makeCipher(key), encryptor As ICryptoTransform = cipher.CreateEncryptor()
            Dim data As Byte() = Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Function DecryptData(ByVal text As String, ByVal key As String) As String
        Using cipher As Aes = makeCipher(key), decryptor As ICryptoTransform = cipher.CreateDecryptor()
            Dim data As Byte() = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Private Shared Function makeCipher(ByVal key As String) As Aes
        Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(key)
        Dim cipher As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create(), md5Hash As MD5 = MD5.Create()
            cipher.Key = sha.ComputeHash(keyBytes)
            cipher.IV = md5Hash.ComputeHash(keyBytes)
        End Using
        Return cipher
    End Function

End Class
