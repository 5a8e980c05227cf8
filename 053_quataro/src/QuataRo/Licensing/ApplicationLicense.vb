' Encrypts and decrypts strings with a fixed Rijndael key, converts dates to and from fixed text,
' and records a trial start date in the local machine registry. SetTrialStartDate ties these
' together: it decodes the key path template, encodes the application name for subkey and value
' names, and stores the encoded date text. EncodeString and DecodeString share key, block size,
' mode and salt, so each reverses the other.
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Globalization

Namespace QuataRo.Licensing
Class ApplicationLicense
    'encrypted static strings. This avoid patching exe file to disable trial expiration
    Private Shared salt() As Byte = {&H0, &H1, &H2, &H3, &H4, &H5, &H6, &H7}
    ''' <summary>
    ''' Outcomes a license check can report; nothing in this class returns them.
    ''' </summary>
    Public Enum enumVerifyResult
        OK
        InvalidSign
        InvalidComputerID
        TrialExpired
        KeyExpired
        SubscriptionExpired
    End Enum

    Public Shared Function EncodeString(ByVal strToEncode As String) As String

        Try
            'create an encryptor for encode the string
            Dim aes As New RijndaelManaged()
            Dim memoryStream As New MemoryStream
            Dim key() As Byte
            aes.KeySize = 256
            aes.BlockSize = 256
            aes.Mode = CipherMode.ECB
            ' The key is 32 bytes (256 / 8), derived from the salt alone, so every call produces
            ' the same key.
            key = New Rfc2898DeriveBytes(Convert.ToBase64String(salt), salt).GetBytes(CType(aes.KeySize / 8, Integer))

            Dim encryptor As New CryptoStream(DirectCast(memoryStream, Stream), aes.CreateEncryptor(key, salt), CryptoStreamMode.Write)
            Dim sw As New StreamWriter(DirectCast(encryptor, Stream))

            'encrypt the string and return the value
            sw.Write(strToEncode)
            sw.Flush()
            ' Closing the CryptoStream writes the final padded block; MemoryStream.ToArray still
            ' works after the stream is closed.
            encryptor.Close()
            sw.Close()
            memoryStream.Close()
            Return (Convert.ToBase64String(memoryStream.ToArray()))
        Catch ex As Exception
            ' Any failure yields Nothing instead of an exception.
            Return (Nothing)
        End Try

    End Function

    Friend Shared Function DecodeString(ByVal strToDecode As String) As String
        Dim ms As MemoryStream
        Dim decrypt As CryptoStream

        Try
            Dim Rijn As New RijndaelManaged()
            ms = New MemoryStream(Convert.FromBase64String(strToDecode))

            Dim key() As Byte

            Rijn.KeySize = 256
            Rijn.BlockSize = 256

            'Set the mode to make the same string every time
            Rijn.Mode = CipherMode.ECB

            'We use the crypt key for salt because it's the same key we used when encrypting
            key = _
                New Rfc2898DeriveBytes(Convert.ToBase64String(salt), salt).GetBytes(CType(Rijn.KeySize / 8, Integer))

            ' Same key and salt as EncodeString, so text produced there decodes back here.
            decrypt = New CryptoStream(DirectCast(ms, Stream), Rijn.CreateDecryptor(key, salt), CryptoStreamMode.Read)

            Dim sr As New StreamReader(DirectCast(decrypt, Stream))

            Dim val As String = sr.ReadToEnd()
            sr.Close()
            ms.Close()

            Return val
        Catch ex As Exception
            ' Bad Base64 or mismatched cipher text returns Nothing rather than throwing.
            Return Nothing
        End Try
    End Function

    Public Shared Function PrepareDate(ByVal dt As Date) As String
        ' Fixed-width, year-first text that UnPrepareDate parses back with the same pattern.
        Return dt.ToString("yyyyMMdd HH:mm:ss")
    End Function

    Public Shared Function UnPrepareDate(ByVal dt As String) As Date
        Dim ReturnDate As New Date(1900, 1, 1)
        ' TryParseExact overwrites ReturnDate through its ByRef argument, so text not matching the
        ' pattern yields Date.MinValue, not the 1900 default.
        Date.TryParseExact(dt, "yyyyMMdd HH:mm:ss", Nothing, DateTimeStyles.AssumeLocal, ReturnDate)
        Return ReturnDate

    End Function

    Public Shared Sub SetTrialStartDate(ByVal dt As Date, ByVal ApplicationName As String)
        Dim MinimumDate As New Date(2000, 1, 1)

        Dim regkey As Microsoft.Win32.RegistryKey
        ' The decoded template's placeholder is filled with the encoded application name; the key
        ' is opened writable so the value can be set below.
        regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(String.Format(DecodeString("g4ED+LGAirbdrXtb785hjRHlbfgUp/a8Wu5XE/a51FBcC5Fv7NblGoAl5mVBlYuDh0WBpzreYMhH+ny5ILtt0A=="), EncodeString(ApplicationName)), True)
        If regkey Is Nothing Then
            regkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(String.Format(DecodeString("g4ED+LGAirbdrXtb785hjRHlbfgUp/a8Wu5XE/a51FBcC5Fv7NblGoAl5mVBlYuDh0WBpzreYMhH+ny5ILtt0A=="), EncodeString(ApplicationName)), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If
        ' Writes only when no value exists, so the first recorded start date is kept and later
        ' calls never reset it.
        If regkey.GetValue(EncodeString(ApplicationName)) = Nothing Then
            regkey.SetValue(EncodeString(ApplicationName), EncodeString(PrepareDate(dt)), Microsoft.Win32.RegistryValueKind.String)
        End If
    End Sub

End Class
End Namespace
