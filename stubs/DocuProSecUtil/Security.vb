' Stands in for the maker's security library (DocuProSecUtil), which encrypts values such as
' social security numbers before they are stored.
Imports System.Security.Cryptography
Imports System.Text

Namespace DocuProSecUtil

    ''' <summary>
    ''' Encrypts text with AES-256 in CBC mode. The key and the IV are both derived from the given
    ''' key, so the same text and key always give the same Base64 result. A value of up to 15
    ''' bytes encrypts to one 16-byte block, which is 24 Base64 characters.
    ''' </summary>
    Public Class Security

        Private Shared ReadOnly Salt As Byte() = Encoding.ASCII.GetBytes("DocuProSecUtil.Security")

        Public Function Encrypt(ByVal text As String, ByVal key As String) As String
            Using derive As New Rfc2898DeriveBytes(key, Salt, 1000),
                  cipher As Aes = Aes.Create()
                cipher.Mode = CipherMode.CBC
                cipher.Padding = PaddingMode.PKCS7
                cipher.Key = derive.GetBytes(32)
                cipher.IV = derive.GetBytes(16)
                Using enc As ICryptoTransform = cipher.CreateEncryptor()
                    Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                    Return Convert.ToBase64String(enc.TransformFinalBlock(plain, 0, plain.Length))
                End Using
            End Using
        End Function

    End Class

End Namespace
