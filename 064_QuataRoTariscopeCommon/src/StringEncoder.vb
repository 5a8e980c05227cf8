' Symmetric string encryption: Encode turns text into Base64 AES ciphertext and Decode reverses
' it. Both derive key and IV from the passphrase and salt, so a string decodes only with the exact
' pair used to encode it.
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Security.Cryptography
Imports System.Reflection
Public Class StringEncoder
    Private Sub New()
        ' cannot be instanciated
    End Sub
    Public Shared Function Encode(ActualPassword As String, Passphrase As String, salt() As Byte) As String
        Try
            Dim aesAlgorithm As Aes = Aes.Create
            Dim bytesClearFile() As Byte = Encoding.UTF8.GetBytes(ActualPassword)
            Dim mstr As New MemoryStream
            ' Key bytes are drawn first and IV bytes next from the same derivation, so Decode must
            ' draw them in the same order. For example, a 256-bit key takes 32 bytes and a 128-bit
            ' block takes 16.
            Dim pwdder As New Rfc2898DeriveBytes(Passphrase, salt)
            Dim csimgfile As New CryptoStream(mstr, aesAlgorithm.CreateEncryptor(pwdder.GetBytes(aesAlgorithm.KeySize / 8), pwdder.GetBytes(aesAlgorithm.BlockSize / 8)), CryptoStreamMode.Write)
            csimgfile.Write(bytesClearFile, 0, bytesClearFile.Length)
            ' Closing flushes the final padded block before ToArray. For example, 5 UTF-8 bytes
            ' become one 16-byte block, which is 24 Base64 characters. Only
            ' TargetInvocationException is caught, and then the input is returned unchanged.
            csimgfile.Close()
            Dim bytesEncryptedFile As Byte() = mstr.ToArray
            mstr.Close()
            Return Convert.ToBase64String(bytesEncryptedFile)
        Catch excepTarget As TargetInvocationException
            Return ActualPassword
        End Try
    End Function

    Public Shared Function Decode(EncryptedString As String, Passphrase As String, salt As Byte()) As String
        Try
            Dim aesAlgorithm As Aes = Aes.Create
            Dim bytesEncFile As Byte() = Convert.FromBase64String(EncryptedString)
            Dim mstr As MemoryStream = New MemoryStream(bytesEncFile)
            Dim pwdder As New Rfc2898DeriveBytes(Passphrase, salt)
            Dim csimgfile As New CryptoStream(mstr, aesAlgorithm.CreateDecryptor(pwdder.GetBytes(aesAlgorithm.KeySize / 8), pwdder.GetBytes(aesAlgorithm.BlockSize / 8)), CryptoStreamMode.Read)
            ' Ciphertext is never shorter than its plaintext, so a buffer the size of the
            ' ciphertext always fits. The read loop collects all output, and totalRead trims the
            ' unused tail.
            Dim bytesClearFile(bytesEncFile.Length) As Byte
            Dim totalRead As Integer = 0
            Dim bytesRead As Integer = csimgfile.Read(bytesClearFile, 0, bytesEncFile.Length)
            Do While bytesRead > 0
                totalRead += bytesRead
                bytesRead = csimgfile.Read(bytesClearFile, totalRead, bytesEncFile.Length - totalRead)
            Loop
            csimgfile.Close()
            mstr.Close()
            Return Encoding.UTF8.GetString(bytesClearFile, 0, totalRead)
        Catch excepTarget As TargetInvocationException
            Return EncryptedString
        End Try
    End Function
End Class
