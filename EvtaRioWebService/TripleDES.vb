Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Public Class TripleDES
    Private key(23) As Byte
    Private iv(7) As Byte

    Public Sub New()
        ' The key is 3DES fixed data. 
        ' No data can be encrypted or decrypted without this key.
        key(0) = &H1
        key(1) = &H2
        key(2) = &H3
        key(3) = &H4
        key(4) = &H5
        key(5) = &H6
        key(6) = &H7
        key(7) = &H8
        key(8) = &H9
        key(9) = &HA
        key(10) = &HB
        key(11) = &HC
        key(12) = &HD
        key(13) = &HE
        key(14) = &HF
        key(15) = &H10
        key(16) = &H11
        key(17) = &H12
        key(18) = &H13
        key(19) = &H14
        key(20) = &H15
        key(21) = &H16
        key(22) = &H17
        key(23) = &H18
        ' The Initialization Vector for the DES encryption routine
        iv(0) = &H41
        iv(1) = &H6E
        iv(2) = &H44
        iv(3) = &H1A
        iv(4) = &H45
        iv(5) = &HB2
        iv(6) = &HC8
        iv(7) = &HDB
    End Sub

    Public Function Encrypt(plainText As String) As Byte()

        ' First we must create a UTF8Encoding object 
        ' to convert the string into a byte array.
        Dim byteConverter As UTF8Encoding = New UTF8Encoding()
        Dim inputInBytes() As Byte = byteConverter.GetBytes(plainText)
        ' Create a new 3DES provider.
        Dim tDESalg As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
        ' Create a DES encryptor from the DES instance.
        Dim desEncrypt As ICryptoTransform
        desEncrypt = tDESalg.CreateEncryptor(key, iv)
        ' Create a memory stream to encrypt to.
        Dim encryptedStream As MemoryStream = New MemoryStream()
        ' Create crypto stream set to write through 
        ' TripleDES encryptor.
        Dim desStream As CryptoStream = New CryptoStream( _
                      encryptedStream, desEncrypt, CryptoStreamMode.Write)
        ' Write the byte array into the crypto stream
        ' (It will end up in the encryption stream) 
        desStream.Write(inputInBytes, 0, inputInBytes.Length)
        desStream.FlushFinalBlock()
        ' Now get the encrypted bytes from the encrypted stream.
        encryptedStream.Position = 0
        Dim output(CInt(encryptedStream.Length - 1)) As Byte
        encryptedStream.Read(output, 0, CInt(encryptedStream.Length))
        ' All done. Close the stream.
        desStream.Close()
        Return output
    End Function


    Public Function Decrypt(inputInBytes() As Byte) As String

        Dim byteConverter As UTF8Encoding = New UTF8Encoding()
        ' Create a new 3DES provider.
        Dim tDESalg As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
        ' Create a DES decryptor from the DES instance.
        Dim desEncrypt As ICryptoTransform = tDESalg.CreateDecryptor(key, iv)
        ' Create a memory stream to decrypt to.
        Dim decryptedStream As MemoryStream = New MemoryStream()
        ' Create crypto stream set to write through 
        ' TripleDES decryptor.
        Dim desStream As CryptoStream = New CryptoStream( _
                     decryptedStream, desEncrypt, CryptoStreamMode.Write)
        ' Write the byte array into the crypto stream
        ' (It will end up in the decryption stream) 
        desStream.Write(inputInBytes, 0, inputInBytes.Length)
        desStream.FlushFinalBlock()
        ' Now get the decrypted bytes from the decrypted stream.
        decryptedStream.Position = 0
        Dim output(CInt(decryptedStream.Length - 1)) As Byte
        decryptedStream.Read(output, 0, CInt(decryptedStream.Length))
        ' All done. Close the stream.
        desStream.Close()
        'Create a UTF8Encoding object to convert the byte array into a string.
        Dim outputResult As New UTF8Encoding()
        ' Convert the bytes to string
        Return outputResult.GetString(output)
    End Function
End Class
