Imports System.Security.Cryptography

''' <summary>
''' Encrypts and decrypts text with Rijndael in CBC mode through the nested class. CreateAlgorithm
''' builds the cipher from a per-call Base64 key and IV, or from the shared Key and IV, which must
''' be set before any call that passes empty text.
''' </summary>
Public Class CCryptography

    ''' <summary>
    ''' AES (Rijndael) in CBC mode with the cipher text as Base64. A key or IV argument that is ""
    ''' means the shared Key or IV; any other is read as Base64.
    ''' </summary>
    Public Class Rijndael
        Public Shared Key As Byte()
        Public Shared IV As Byte()

        Private Shared Function CreateAlgorithm(ByVal KeyText As String, ByVal IVText As String) As RijndaelManaged
            Dim Algorithm As New RijndaelManaged
            Algorithm.Mode = CipherMode.CBC
            ' String.IsNullOrEmpty means Nothing also selects the shared array. The Key setter
            ' throws unless the length is a valid Rijndael key size of 16, 24 or 32 bytes.
            Algorithm.Key = If(String.IsNullOrEmpty(KeyText), Key, Convert.FromBase64String(KeyText))
            Algorithm.IV = If(String.IsNullOrEmpty(IVText), IV, Convert.FromBase64String(IVText))
            Return Algorithm
        End Function

        Public Shared Function Encrypt(ByVal PlainText As String, ByVal KeyText As String, ByVal IVText As String, ByVal Extra1 As String, ByVal Extra2 As String) As String
            Using Algorithm As RijndaelManaged = CreateAlgorithm(KeyText, IVText)
                Dim PlainBytes As Byte() = Text.Encoding.UTF8.GetBytes(PlainText)
                Return Convert.ToBase64String(Algorithm.CreateEncryptor.TransformFinalBlock(PlainBytes, 0, PlainBytes.Length))
            End Using
        End Function

        Public Shared Function Decrypt(ByVal CipherText As String, ByVal KeyText As String, ByVal IVText As String) As String
            Using Algorithm As RijndaelManaged = CreateAlgorithm(KeyText, IVText)
                ' Malformed Base64 throws FormatException here, and nothing in this class catches
                ' exceptions.
                Dim CipherBytes As Byte() = Convert.FromBase64String(CipherText)
                Return Text.Encoding.UTF8.GetString(Algorithm.CreateDecryptor.TransformFinalBlock(CipherBytes, 0, CipherBytes.Length))
            End Using
        End Function
    End Class

End Class
