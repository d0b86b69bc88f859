Imports System.Security.Cryptography
Imports System.Text

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ' Symmetric encryption of the sensitive values kept in configuration files. The text is
    ' encrypted with AES under a key derived from a fixed pass phrase and written as Base64.
    Public Class CLS_Encryption

        Private Shared ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("LORVAVEX.PROCNASA")
        Private Const PassPhrase As String = "PROCNASA-CLS_Encryption"

        Private Shared Function CreateAlgorithm() As Aes
            Dim Algorithm As Aes = Aes.Create()
            Using KeyBytes As New Rfc2898DeriveBytes(PassPhrase, Salt, 1000)
                Algorithm.Key = KeyBytes.GetBytes(32)
                Algorithm.IV = KeyBytes.GetBytes(16)
            End Using
            Return Algorithm
        End Function

        ' Nothing and empty text are returned as they are.
        Public Shared Function Encrypt(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return Text
            Using Algorithm As Aes = CreateAlgorithm(), Encryptor As ICryptoTransform = Algorithm.CreateEncryptor()
                Dim Data As Byte() = Encoding.UTF8.GetBytes(Text)
                Return Convert.ToBase64String(Encryptor.TransformFinalBlock(Data, 0, Data.Length))
            End Using
        End Function

        Public Shared Function Decrypt(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return Text
            Using Algorithm As Aes = CreateAlgorithm(), Decryptor As ICryptoTransform = Algorithm.CreateDecryptor()
                Dim Data As Byte() = Convert.FromBase64String(Text)
                Return Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Data, 0, Data.Length))
            End Using
        End Function

        ' The key is 256 bits long (AES-256), so the AES-256 text of the configuration files is read as Decrypt reads it.
        Public Shared Function AES256_Decrypt(ByVal Text As String) As String
            Return Decrypt(Text)
        End Function

    End Class
End Namespace
