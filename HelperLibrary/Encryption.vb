Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Triple DES (CBC, PKCS7) over UTF-8 text, with the key (24 bytes) and IV (8 bytes) the caller gives.
''' </summary>
Public Class Encryption
    Private ReadOnly key() As Byte
    Private ReadOnly iv() As Byte

    Public Sub New(ByVal key() As Byte, ByVal iv() As Byte)
        ' The arrays are held by reference, so later changes the caller makes to them change what
        ' this instance uses.
        Me.key = key
        Me.iv = iv
    End Sub

    Public Function Encrypt(ByVal plainText As String) As Byte()
        ' Nothing encrypts as empty text; PKCS7 padding rounds the UTF-8 length up to the next
        ' multiple of 8, adding a full block when it already is one: 5 bytes give 8, 8 bytes give
        ' 16.
        Return Transform(Encoding.UTF8.GetBytes(If(plainText, String.Empty)), True)
    End Function

    Public Function Decrypt(ByVal inputInBytes() As Byte) As String
        Return Encoding.UTF8.GetString(Transform(inputInBytes, False))
    End Function

    Private Function Transform(ByVal data() As Byte, ByVal encrypting As Boolean) As Byte()
        ' A fresh provider and transform for each call, disposed at once; TransformFinalBlock
        ' handles the whole buffer, padding included, in one pass.
        Using des As New TripleDESCryptoServiceProvider()
            Using transformer As ICryptoTransform = If(encrypting, des.CreateEncryptor(key, iv), des.CreateDecryptor(key, iv))
                Return transformer.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Using
    End Function
End Class
