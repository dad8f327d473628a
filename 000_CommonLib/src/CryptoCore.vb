Imports System.Security.Cryptography
Imports System.Text

Namespace CommonLib

    ''' <summary>
    ''' Reversible encryption of the values the program stores (passwords, connection strings):
    ''' AES with a key derived from the program's pass phrase, as Base64 text.
    ''' </summary>
    Public Class CryptoCore

        ''' <summary>
        ''' Key and IV are the first 32 and the next 16 bytes of one derivation from a fixed phrase
        ''' and salt with 1000 iterations, so every instance holds the same pair and any instance
        ''' decrypts what another encrypted. Taking the bytes in another order would change both,
        ''' and stored values would no longer decrypt.
        ''' </summary>
        Private ReadOnly Key As Byte()
        Private ReadOnly IV As Byte()

        Public Sub New()
            Using Derive As New Rfc2898DeriveBytes("Clouds", Encoding.UTF8.GetBytes("CloudsSalt"), 1000)
                Key = Derive.GetBytes(32)
                IV = Derive.GetBytes(16)
            End Using
        End Sub

        ''' <summary>
        ''' Nothing is encrypted as an empty string; with the fixed IV the same text always gives
        ''' the same Base64 result.
        ''' </summary>
        Public Function EncryptString(ByVal Text As String) As String
            Using Algorithm As Aes = Aes.Create(), Encryptor As ICryptoTransform = Algorithm.CreateEncryptor(Key, IV)
                Dim Plain As Byte() = Encoding.UTF8.GetBytes(If(Text, ""))
                Return System.Convert.ToBase64String(Encryptor.TransformFinalBlock(Plain, 0, Plain.Length))
            End Using
        End Function

        ''' <summary>
        ''' FromBase64String throws FormatException on text that is not Base64.
        ''' </summary>
        Public Function DecryptString(ByVal Text As String) As String
            Using Algorithm As Aes = Aes.Create(), Decryptor As ICryptoTransform = Algorithm.CreateDecryptor(Key, IV)
                Dim Cipher As Byte() = System.Convert.FromBase64String(Text)
                Return Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Cipher, 0, Cipher.Length))
            End Using
        End Function

    End Class

End Namespace
