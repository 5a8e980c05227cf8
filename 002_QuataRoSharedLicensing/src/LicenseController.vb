Imports System.Xml
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.IO
Imports System.Security
Imports Microsoft.Win32

''' <summary>
''' Outcomes of Verify. Only the first failing check is reported.
''' </summary>
Public Enum EnumVerifyResult
    OK
    InvalidSign
    InvalidComputerID
    TrialExpired
    KeyExpired
    SubscriptionExpired
End Enum
''' <summary>
''' Holds the RSA key and the currently loaded ApplicationKey. Key files are signed XML, encrypted
''' with a Rijndael key derived from the RSA modulus. Load decrypts and checks the signature, and
''' Verify then checks machine ID, date range, trial and subscription.
''' </summary>
Public Class LicenseController
    Private RSAKey As RSAParameters
    ''' <summary>
    ''' Shared by every cipher here, both as the derivation salt and as the IV argument. Changing it
    ''' makes all existing encoded strings, registry entries and key files unreadable.
    ''' </summary>
    Private Shared salt As Byte() = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
    Private CurrentKey As ApplicationKey = New ApplicationKey
    ''' <summary>
    ''' Must be assigned before Verify runs on a key that carries a ComputerID, because Verify
    ''' invokes it.
    ''' </summary>
    Public ID As Func(Of String)

    Public Sub New()

    End Sub
    Public Sub New(xmlkeystring As String, IsPrivate As Boolean)
        ImportKey(xmlkeystring, IsPrivate)
    End Sub
    Public Sub New(rsakey As RSAParameters)
        ImportKey(rsakey)
    End Sub
    Private Function ImportKey(key As RSAParameters) As Boolean
        RSAKey = key
        Return True
    End Function
    Private Function ImportKey(xmlstring As String, IsPrivate As Boolean) As Boolean
        Dim CSP As New RSACryptoServiceProvider
        CSP.FromXmlString(xmlstring)
        ' With IsPrivate False only the modulus and exponent are exported. Load works with that,
        ' but Save cannot sign with it.
        RSAKey = CSP.ExportParameters(IsPrivate)
        Return True
    End Function

    ''' <summary>
    ''' Encripts string using AES
    ''' </summary>
    ''' <param name="strToEncode"></param>
    ''' <returns></returns>
    ''' <remarks>Compatible with JavaScript AES encryption code :
    '''        var salt = CryptoJS.lib.WordArray.create([/* salt bytes */]);
    '''        var encrypted = CryptoJS.AES.encrypt(strToEncrypt, salt, { mode: CryptoJS.mode.ECB,keySize:256/32,padding: CryptoJS.pad.Pkcs7 });</remarks>
    Friend Shared Function EncodeString(strToEncode As String) As String
        Try
            Using ms As New MemoryStream
                Dim tdes As New RijndaelManaged
                tdes.KeySize = 256
                tdes.BlockSize = 256
                tdes.Mode = CipherMode.ECB
                Dim PDB As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(Convert.ToBase64String(salt), salt)
                ' KeySize is in bits, so 256 >> 3 requests 32 bytes.
                Dim keyBytes As Byte() = PDB.GetBytes(tdes.KeySize >> 3)
                Using cs As New CryptoStream(ms, tdes.CreateEncryptor(keyBytes, salt), CryptoStreamMode.Write)
                    Using sw As New StreamWriter(cs)
                        sw.Write(strToEncode)
                    End Using
                End Using
                ' Read after the CryptoStream's Using ends, because disposing it writes the final
                ' padded block. Reading earlier would drop that block.
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decripts string using AES
    ''' </summary>
    ''' <param name="strToDecode"></param>
    ''' <returns></returns>
    ''' <remarks>Compatible with JavaScript AES encryption code :
    '''        var salt = CryptoJS.lib.WordArray.create([/* salt bytes */]);
    '''        var encrypted = CryptoJS.AES.encrypt(strToEncrypt, salt, { mode: CryptoJS.mode.ECB,keySize:256/32,padding: CryptoJS.pad.Pkcs7 });</remarks>
    Public Shared Function DecodeString(strToDecode As String) As String
        Try
            Using ms As New MemoryStream(Convert.FromBase64String(strToDecode))
                Dim PDB = New Rfc2898DeriveBytes(Convert.ToBase64String(salt), salt)
                Dim tdes As New RijndaelManaged
                tdes.KeySize = 256
                tdes.BlockSize = 256
                tdes.Mode = CipherMode.ECB
                Dim keyBytes = PDB.GetBytes(tdes.KeySize >> 3)
                Using cs = New CryptoStream(ms, tdes.CreateDecryptor(keyBytes, salt), CryptoStreamMode.Read)
                    Using sr As New StreamReader(cs)
                        Return sr.ReadToEnd()
                    End Using
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the trial start from HKLM. The subkey path comes from a decoded template filled with
    ''' the encoded application name, and that encoded name is also the value name. If anything is
    ''' missing, the Catch keeps the fallback date. A 30-day trial then counts from that old date,
    ''' so Verify reports TrialExpired.
    ''' </summary>
    Private Function GetTrialStartDate() As Date
        Dim result As New Date(2000, 1, 1)
        Try
            result = ApplicationKey.UnPrepareDate(DecodeString(Registry.LocalMachine.OpenSubKey(String.Format(DecodeString("g4ED+LGAirbdrXtb785hjRHlbfgUp/a8Wu5XE/a51FBcC5Fv7NblGoAl5mVBlYuDh0WBpzreYMhH+ny5ILtt0A=="), EncodeString(CurrentKey.ApplicationName))).GetValue(EncodeString(CurrentKey.ApplicationName)).ToString())).Value
        Catch
            'Cannot find registry key
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Writes the prepared date at the same subkey and value name that GetTrialStartDate reads.
    ''' This requires HKLM write access.
    ''' </summary>
    Private Shared Sub SetTrialStartDate(dt As Date, ApplicationName As String)
        'Registry key not exist, create it

        Dim result As New Date(2000, 1, 1)
        Registry.LocalMachine.CreateSubKey(String.Format(DecodeString("g4ED+LGAirbdrXtb785hjRHlbfgUp/a8Wu5XE/a51FBcC5Fv7NblGoAl5mVBlYuDh0WBpzreYMhH+ny5ILtt0A=="), EncodeString(ApplicationName))).SetValue(EncodeString(ApplicationName), ApplicationKey.PrepareDate(dt))

    End Sub
    ''' <summary>
    ''' Returns the earlier of the trial end and ValidTo, or Nothing when the key has neither. For
    ''' example, trial start plus 30 days landing on the 31st, with ValidTo on the 15th, returns the
    ''' 15th.
    ''' </summary>
    Public Function GetExpireDate() As Date?
        Dim ExpireDate As Date?

        ' Integer.Parse throws on a non-numeric TrialPeriod, and nothing here catches it.
        If Not StringExtension.IsNullOrEmpty(CurrentKey.TrialPeriod) Then
            'Get trial time
            'Calculate trial period
            'Return date
            ExpireDate = GetTrialStartDate.AddDays(Integer.Parse(CurrentKey.TrialPeriod))
        End If

        If Not StringExtension.IsNullOrEmpty(CurrentKey.ValidTo) Then
            'Get validto date
            'Return date
            If Not ExpireDate.HasValue OrElse ExpireDate > ApplicationKey.UnPrepareDate(CurrentKey.ValidTo) Then
                ExpireDate = ApplicationKey.UnPrepareDate(CurrentKey.ValidTo)
            End If
        End If

        Return ExpireDate
    End Function
    ''' <summary>
    ''' Returns the data of every value under the application's LicenseKey subkey. If the subkey is
    ''' absent, OpenSubKey yields Nothing and GetValueNames throws inside the Try. The result is
    ''' then only trial.key beside the executable.
    ''' </summary>
    Public Function GetLocalKeyNames(ApplicationName As String, Optional RegistrySection As RegistryKey = Nothing) As List(Of String)
        Dim Result As New List(Of String)
        If RegistrySection Is Nothing Then RegistrySection = Microsoft.Win32.Registry.LocalMachine
        Dim regKey As Microsoft.Win32.RegistryKey = RegistrySection.OpenSubKey(String.Format("SOFTWARE\QuataRo\{0}\LicenseKey", ApplicationName), Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree)
        Try
            Dim KeyNames = regKey.GetValueNames
            For Each sKey In KeyNames
                Result.Add(regKey.GetValue(sKey).ToString)
            Next
        Catch
            Result.Add(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "trial.key"))
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Writes the Filename value directly. If that fails, for example without admin rights, it runs
    ''' the helper executable elevated with "runas" and waits for it. Exit code 1 or a failed
    ''' launch, such as a declined elevation prompt, returns False, and any other exit code returns
    ''' True.
    ''' </summary>
    Public Shared Function SaveLocalKeyName(ApplicationName As String, RegistrySection As Microsoft.Win32.RegistryKey, FileName As String) As Boolean
        ' Registry.SetValue needs a full path that starts with a root name, so
        ' RegistrySection.Name supplies that root, for example HKEY_LOCAL_MACHINE.
        Dim regPath As String = String.Format("{0}\SOFTWARE\QuataRo\{1}\LicenseKey", RegistrySection.Name, ApplicationName)
        Try
            Registry.SetValue(regPath, "Filename", FileName, RegistryValueKind.String)
            Return True
        Catch ex As Exception
            Dim processInfo As New ProcessStartInfo
            processInfo.UseShellExecute = True
            processInfo.WorkingDirectory = Environment.CurrentDirectory
            processInfo.FileName = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "uacprocessor.exe")
            processInfo.Arguments = String.Format("writereg ""{0}"" ""Filename"" ""{1}""", regPath, FileName)
            ' The following properties run the new process as administrator
            processInfo.Verb = "runas"

            ' Start the new process
            Try
                Dim p As Process = System.Diagnostics.Process.Start(processInfo)
                p.WaitForExit()
                If p.ExitCode = 1 Then Throw New Exception("Failed to write registry.")
                Return True
            Catch
                Return False
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Signs the current key as XML and writes it encrypted to Filename, which is created or
    ''' overwritten. Content receives the signed plaintext XML. This requires RSAKey to hold private
    ''' parameters.
    ''' </summary>
    Public Sub Save(Filename As String, Optional ByRef Content As String = "")
        Using fs As New FileStream(Filename, FileMode.Create)
            Dim tdes As New RijndaelManaged
            tdes.KeySize = 256
            tdes.BlockSize = 256
            tdes.Mode = CipherMode.ECB
            ' The password is the modulus as uppercase hex with the dashes removed, so bytes A1 B2
            ' become "A1B2". Save and Load use the same public modulus, so they derive identical
            ' cipher keys.
            Dim PDB As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(BitConverter.ToString(RSAKey.Modulus).Replace("-", String.Empty), salt)

            Dim keyBytes As Byte() = PDB.GetBytes(tdes.KeySize >> 3)
            Using cs As CryptoStream = New CryptoStream(fs, tdes.CreateEncryptor(keyBytes, salt), CryptoStreamMode.Write)

                Dim Key As New RSACryptoServiceProvider()
                Key.ImportParameters(RSAKey)
                Dim xmlYourDocument As XmlDocument = CurrentKey.ToXML

                Dim signer As SignedXml = New SignedXml(xmlYourDocument)
                signer.SigningKey = Key
                ' An empty URI signs the whole document. The enveloped transform excludes the
                ' Signature element itself, so appending it afterwards keeps the signature valid.
                Dim docReference As Reference = New Reference("")
                docReference.AddTransform(New XmlDsigEnvelopedSignatureTransform(False))
                signer.AddReference(docReference)
                signer.ComputeSignature()
                xmlYourDocument.DocumentElement.AppendChild(signer.GetXml)
                Content = xmlYourDocument.OuterXml
                Using writer As XmlTextWriter = New XmlTextWriter(cs, System.Text.Encoding.UTF8)
                    xmlYourDocument.WriteTo(writer)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Decrypts, parses and checks the signature before replacing CurrentKey. Any failure,
    ''' including a wrong key, a corrupt file or a missing signature, returns False and keeps the
    ''' previously loaded key. SyncLock makes concurrent loads on one instance run one at a time.
    ''' </summary>
    Public Function Load(FileContent As Byte()) As Boolean
        Try
            SyncLock Me
                Dim xmlYourDocument As New XmlDocument()
                ' With no resolver, the parser fetches no external DTDs or entities while loading
                ' the decrypted text.
                xmlYourDocument.XmlResolver = Nothing
                Using ms As New MemoryStream(FileContent, False)
                    Dim tdes As New RijndaelManaged
                    tdes.KeySize = 256
                    tdes.BlockSize = 256
                    tdes.Mode = CipherMode.ECB
                    Dim PDB As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(BitConverter.ToString(RSAKey.Modulus).Replace("-", String.Empty), salt)
                    Dim keyBytes As Byte() = PDB.GetBytes(tdes.KeySize >> 3)
                    Using cs As New CryptoStream(ms, tdes.CreateDecryptor(keyBytes, salt), CryptoStreamMode.Read)
                        Using sr As New StreamReader(cs)
                            xmlYourDocument.LoadXml(sr.ReadToEnd)
                        End Using
                    End Using
                End Using

                Dim verifier As SignedXml = New SignedXml(xmlYourDocument)
                ' Uses the first Signature element in the XML-DSig namespace. If there is none,
                ' LoadXml receives Nothing and throws, and Load returns False.
                verifier.LoadXml(CType(xmlYourDocument.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")(0), XmlElement))
                Dim rsa As New RSACryptoServiceProvider
                rsa.ImportParameters(RSAKey)
                If verifier.CheckSignature(rsa) Then
                    CurrentKey = ApplicationKey.FromXML(xmlYourDocument)
                    Return True
                Else
                    Return False
                End If
            End SyncLock
        Catch
            Return False
        End Try
    End Function

    Friend ReadOnly Property Key As ApplicationKey
        Get
            Return CurrentKey
        End Get
    End Property
    Public Function Verify() As EnumVerifyResult
        Return Verify(Nothing)
    End Function
    ''' <summary>
    ''' Checks run in this order, and the first failure wins: computer ID, ValidFrom, ValidTo,
    ''' trial, subscription. A ValidFrom still in the future also reports KeyExpired.
    ''' </summary>
    Public Function Verify(ApplicationReleaseDate As Date?) As EnumVerifyResult
        ' CurrentKey starts as an empty ApplicationKey, so this throw is reached only if a load
        ' replaced it with Nothing.
        If CurrentKey Is Nothing Then
            Throw New Exception("Activation key is not loaded")
        End If

        If StringExtension.IsNullOrEmpty(CurrentKey.ComputerID) = False Then
            'Check computer ID
            If String.Compare(CurrentKey.ComputerID, ID()) <> 0 Then
                Return EnumVerifyResult.InvalidComputerID
            End If
        End If

        If StringExtension.IsNullOrWhitespace(CurrentKey.ValidFrom) = False AndAlso
            ApplicationKey.UnPrepareDate(CurrentKey.ValidFrom) > Date.Now Then
            Return EnumVerifyResult.KeyExpired
        End If

        If StringExtension.IsNullOrWhitespace(CurrentKey.ValidTo) = False AndAlso
            ApplicationKey.UnPrepareDate(CurrentKey.ValidTo) < Date.Now Then
            Return EnumVerifyResult.KeyExpired
        End If

        If StringExtension.IsNullOrWhitespace(CurrentKey.TrialPeriod) = False Then
            'Check trial period
            Dim TrialDate As Date = GetTrialStartDate()
            ' Convert.ToInt32 throws on a non-numeric value. Without a registry entry, the
            ' fallback start date makes any normal trial length already expired.
            If TrialDate.AddDays(Convert.ToInt32(CurrentKey.TrialPeriod)) < Date.Now Then
                Return EnumVerifyResult.TrialExpired
            End If
        End If


        ' Checked only when the caller passes a release date. Verify() passes Nothing, so this
        ' check is skipped. A release date one day after SubscriptionTo returns
        ' SubscriptionExpired.
        If ApplicationReleaseDate IsNot Nothing AndAlso StringExtension.IsNullOrWhitespace(CurrentKey.SubscriptionTo) = False Then
            If ApplicationReleaseDate > ApplicationKey.UnPrepareDate(CurrentKey.SubscriptionTo) Then
                Return EnumVerifyResult.SubscriptionExpired
            End If
        End If


        Return EnumVerifyResult.OK
    End Function

End Class
