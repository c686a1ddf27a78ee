Imports System.Text
Imports HelperLibrary

''' <summary>
''' The cipher of encrypted chat messages: Triple DES under the chat key, written as Base64 so the
''' result holds no character that the message format uses.
''' </summary>
Public Class ChatEncryption
    Private Shared ReadOnly Key() As Byte = {67, 104, 97, 116, 75, 101, 121, 45, 69, 118, 116, 97, 82, 105, 111, 45, 83, 101, 114, 118, 101, 114, 50, 52}
    Private Shared ReadOnly IV() As Byte = {67, 104, 97, 116, 73, 86, 48, 56}
    Private ReadOnly cipher As New Encryption(Key, IV)

    ''' <summary>The text encrypted, as Base64; useUnicode encrypts its UTF-16 form instead of UTF-8.</summary>
    Public Function EncryptStr(ByVal text As String, ByVal useUnicode As Boolean) As String
        If useUnicode Then text = Convert.ToBase64String(Encoding.Unicode.GetBytes(text))
        Return Convert.ToBase64String(cipher.Encrypt(text))
    End Function

    Public Function DecryptStr(ByVal text As String, ByVal useUnicode As Boolean) As String
        Dim plain As String = cipher.Decrypt(Convert.FromBase64String(text))
        If useUnicode Then plain = Encoding.Unicode.GetString(Convert.FromBase64String(plain))
        Return plain
    End Function
End Class
