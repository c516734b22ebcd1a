Namespace LibDgt

    ''' <summary>
    ''' AES with a key made from the SHA-256 of the key string; the text is the Base64 of the IV and
    ''' the cipher.
    ''' </summary>
    Public Class ByteCrypto

        Public Enum optionENUM
            Return_DecryptOnly
        End Enum

        Private Shared Function NewAes(key As String) As Security.Cryptography.Aes
            Dim aes = Security.Cryptography.Aes.Create()
            aes.Key = Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(key))
            Return aes
        End Function

        Public Shared Function Encrypt(data As Byte(), key As String) As String
            Using aes = NewAes(key), enc = aes.CreateEncryptor()
                Return Convert.ToBase64String(aes.IV.Concat(enc.TransformFinalBlock(data, 0, data.Length)).ToArray)
            End Using
        End Function

        Public Shared Function DecryptBytes(data As String, key As String) As Byte()
            Dim raw = Convert.FromBase64String(data)
            Using aes = NewAes(key)
                aes.IV = raw.Take(16).ToArray
                Using dec = aes.CreateDecryptor()
                    Return dec.TransformFinalBlock(raw, 16, raw.Length - 16)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Empty or missing data gives "".
        ''' </summary>
        Public Shared Function Decrypt(data As String, key As String, opt As optionENUM) As String
            If String.IsNullOrEmpty(data) Then Return ""
            Return Text.Encoding.UTF8.GetString(DecryptBytes(data, key))
        End Function
    End Class

End Namespace
