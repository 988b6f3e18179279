' Stand-in for the generated code's runtime library (BaseClasses): encryption of the names and keys that URLs and page
' method arguments carry (Page.Encrypt; GetFieldData and the pages that read them decrypt). AES with a key made from
' the appSetting "URLEncryptionKey" (default "ValraNix"); URL-safe base64. The same text always encrypts the same way.
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Text

Namespace BaseClasses.Utils
    Public Class CryptoUtils
        ' Made once from the setting: every call encrypts with the same key.
        Private Shared ReadOnly Key() As Byte = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(If(ConfigurationManager.AppSettings("URLEncryptionKey"), "ValraNix")))

        Private Shared Function NewAes() As Aes
            Dim a As Aes = Aes.Create()
            a.Key = Key
            a.IV = Key.Take(16).ToArray()
            Return a
        End Function

        Public Shared Function Encrypt(text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Using a As Aes = NewAes(), t As ICryptoTransform = a.CreateEncryptor()
                Dim data() As Byte = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(t.TransformFinalBlock(data, 0, data.Length)).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            End Using
        End Function

        Public Shared Function Decrypt(text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Dim b64 As String = text.Replace("-"c, "+"c).Replace("_"c, "/"c)
            Using a As Aes = NewAes(), t As ICryptoTransform = a.CreateDecryptor()
                Dim data() As Byte = Convert.FromBase64String(b64.PadRight(b64.Length + (4 - b64.Length Mod 4) Mod 4, "="c))
                Return Encoding.UTF8.GetString(t.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        ' Text that Encrypt made, decrypted; any other text (a plain name or key) as it is.
        Public Shared Function DecryptIfEncrypted(text As String) As String
            Try
                Return Decrypt(text)
            Catch ex As Exception
                Return text
            End Try
        End Function
    End Class
End Namespace
