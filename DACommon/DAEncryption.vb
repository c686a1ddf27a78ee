Imports HelperLibrary
Imports Microsoft.Win32

Public Class DAEncryption

    Private enc As Encryption
    Private ENC_Key() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
    Private ENC_IV() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}

    ''' <summary>
    ''' Builds the helper once per instance from the key and IV fields, whose initializers run
    ''' before this body. Encrypt and Decrypt simply delegate to it.
    ''' </summary>
    Public Sub New()
        enc = New Encryption(ENC_Key, ENC_IV)
    End Sub

    Public Function Encrypt(ByVal plainText As String) As Byte()
        Return enc.Encrypt(plainText)
    End Function

    Public Function Decrypt(ByVal inputInBytes() As Byte) As String
        Return enc.Decrypt(inputInBytes)
    End Function

End Class
