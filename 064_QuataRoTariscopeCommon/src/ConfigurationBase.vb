Option Strict On
Option Explicit On
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Base for settings classes whose sensitive values are encrypted with a password. T is meant
''' to be the derived settings type, so ToSave can return it.
''' </summary>
Public MustInherit Class ConfigurationBase(Of T As Class)
    ''' <summary>
    ''' Abstract Encrypt method.
    ''' Derived classes should implement an Encrypt method with encrypting logic
    ''' </summary>
    Public MustOverride Sub Encrypt()
    ''' <summary>
    ''' Abstract Decrypt method.
    ''' Derived classes should implement a Decrypt method with decrypting logic
    ''' </summary>
    Public MustOverride Sub Decrypt()

    ''' <summary>
    ''' Returns a shallow copy, so reference-typed members are shared with this instance. The
    ''' result is Nothing when the instance is not a T.
    ''' </summary>
    Public Function ToSave() As T
        Return TryCast(MemberwiseClone(), T)
    End Function

    ''' <summary>
    ''' Derived classes can call this helper method for encrypting data
    ''' </summary>
    Protected Function Encrypt(Text As String, Pass As String) As String
        ' Null or empty input is returned unchanged, so unset values stay unset and are never
        ' encrypted.
        If String.IsNullOrEmpty(Text) Then Return Text
        Try
            ' UTF-16 is used here, so Decrypt must decode with Encoding.Unicode as well.
            Dim clearBytes As Byte() = Global.System.Text.Encoding.Unicode.GetBytes(Text)

            Using encryptor As Aes = Aes.Create()
                ' Key and IV both come from one password-derived stream, taken in a fixed
                ' order: 32 bytes, then 16. Decrypt must repeat this order exactly. The same
                ' password and text always give the same cipher text.
                Dim pdb As New Rfc2898DeriveBytes(Pass, Global.System.Text.Encoding.UTF8.GetBytes("SALT_PLACEHOLDER"))
                encryptor.Key = pdb.GetBytes(32)
                encryptor.IV = pdb.GetBytes(16)

                Using ms As New MemoryStream()
                    Using cs As New CryptoStream(ms, encryptor.CreateEncryptor(), CryptoStreamMode.Write)
                        cs.Write(clearBytes, 0, clearBytes.Length)
                        ' Closing flushes the final padded block into ms, which must happen
                        ' before ms.ToArray is read.
                        cs.Close()
                    End Using
                    Text = Convert.ToBase64String(ms.ToArray())
                End Using
            End Using
            Return Text
        Catch
            ' Any failure gives an empty string, which looks the same as an empty input.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Derived classes can call this helper method for decrypting data
    ''' </summary>
    Protected Function Decrypt(Text As String, Pass As String) As String
        If String.IsNullOrEmpty(Text) Then Return Text
        Try
            ' Base64 never contains spaces, so a space is read as a '+' that was turned into a
            ' space along the way.
            Text = Text.Replace(" ", "+")
            Dim cipherBytes As Byte() = Convert.FromBase64String(Text)

            Using encryptor As Aes = Aes.Create()
                Dim pdb As New Rfc2898DeriveBytes(Pass, Global.System.Text.Encoding.UTF8.GetBytes("SALT_PLACEHOLDER"))
                encryptor.Key = pdb.GetBytes(32)
                encryptor.IV = pdb.GetBytes(16)

                Using ms As New MemoryStream()
                    Using cs As New CryptoStream(ms, encryptor.CreateDecryptor(), CryptoStreamMode.Write)
                        cs.Write(cipherBytes, 0, cipherBytes.Length)
                        cs.Close()
                    End Using
                    Text = Global.System.Text.Encoding.Unicode.GetString(ms.ToArray())
                End Using
            End Using
            Return Text
        Catch
            ' A wrong password or malformed Base64 gives an empty string instead of an
            ' exception.
            Return String.Empty
        End Try
    End Function

End Class
