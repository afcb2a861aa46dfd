' Stand-in for the maker's library PCLASS_C001, which is not to be had: clsTCryptStr encrypts for real
' (AES with a random IV, Base64 text) with a key of this stand-in's own.
Namespace PCLASS_C001.pub
    Public Class clsTCryptStr
        Private ReadOnly bKey As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("libGSpxx stand-in key"))

        Public Function EncryptString(ByVal strIn As String) As String
            Using cipher As Aes = Aes.Create()
                cipher.Key = bKey
                Dim bIn As Byte() = Encoding.UTF8.GetBytes(strIn)
                Return Convert.ToBase64String(cipher.IV.Concat(cipher.CreateEncryptor().TransformFinalBlock(bIn, 0, bIn.Length)).ToArray())
            End Using
        End Function

        Public Function DecryptString(ByVal strIn As String) As String
            Dim bIn As Byte() = Convert.FromBase64String(strIn)
            Using cipher As Aes = Aes.Create()
                cipher.Key = bKey
                cipher.IV = bIn.Take(16).ToArray()
                Return Encoding.UTF8.GetString(cipher.CreateDecryptor().TransformFinalBlock(bIn, 16, bIn.Length - 16))
            End Using
        End Function
    End Class
End Namespace
