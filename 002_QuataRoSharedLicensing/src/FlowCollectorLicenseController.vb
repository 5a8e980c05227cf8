Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
''' <summary>
''' Wraps a LicenseController built from the embedded public key. It supplies the machine-ID
''' function, finds the key file through a registry value in HKLM, and stores uploaded keys in the
''' common data folder.
''' </summary>
Public Class FlowCollectorLicenseController
    Private ThisLicense As LicenseController
    Private mKeyContent As String = String.Empty  'It is unused but might be necessary for some individual applications
    ''' <summary>
    ''' Stored in encoded form. The constructor passes it through DecodeString to get the RSA key
    ''' XML, while GetPublicKey returns it still encoded.
    ''' </summary>
    Private Const keydata = "zTHYu2svxdbWK7PP+R7TQC7tUOw+f7GunYofVThidqM8Rskn0+0r0cbXfm1gIWicvJZRkKYSaNKRz36oLEEKpWh3Al1X7xkQdUL4JuxWVv5Qqt3RK5wBW8RzopxoKLEdAL0Ta7/eVjn2qL7RX+HDdq1hpQ8UlBiB7oYwHEuUCixi1ljjULgtqFDfBptgtYnuYJ/OFnPKocBne9cTYOfqWElKr0v1COtdSMZDacopMY9qSDOOUOyQa7aTULO3FTaGM8oh5oWO4TSPjJHXBp4jmrc4040pt2qlFkKNhaU05TxSAdMctCaPkBzlccz6Lup8xxFAt9+7TzH7s/AZhfzRZJTMDPwGsgfbGl7bVUzs6/BN8q4mZzXluRKcA3qa2BcQ7HB9Aof3UVk7C8ojNyVe+fdnslfyLG6+dJrELvj8IxzpbCwaF73DAVb3T4ZcVnTa24LqaJxGw7Q31VuGVyI+cYg6wfu11sMAhA32cjvd8SQSQgk8VsNbHjnAo/lrs8tmMuO7udxAByXeRv3XAt9uMXQ1ceuqwlwV9RuZerbDcDE="
    Public Const ApplicationName As String = "Flow Collector"
    Public ReadOnly Property KeyContent As String
        Get
            Return mKeyContent
        End Get
    End Property
    Public Sub New()
        ' IsPrivate is False, so only the public parameters are kept. That is enough for Load and
        ' Verify to check signatures and derive the file cipher key, but not for
        ' LicenseController.Save to sign.
        ThisLicense = New LicenseController(LicenseController.DecodeString(keydata), False)
    End Sub
    ''' <summary>
    ''' A local path is read directly and no ID function is assigned on this branch. The other
    ''' branch hands the string to the overload that reads the path from the registry.
    ''' </summary>
    Public Sub Load(KeyLocation As String, LocalLocation As Boolean)
        If LocalLocation Then
            'Local key
            If Not ThisLicense.Load(File.ReadAllBytes(KeyLocation)) Then Throw New Exception("The activation key is not valid")

        Else
            'network key
            Load(KeyLocation)
        End If
    End Sub
    Private Const REG_KEY_LICENSEPATH As String = "LicenseFile"
    Private Const TRIAL_FILENAME As String = "trial.key"
    Private Const ACTIVATIONKEY_FILENAME As String = "flowcollector.key"

    ''' <summary>
    ''' Installs the machine-ID function and then loads the file named by the HKLM value. The trial
    ''' file in the common folder is the default. The parameter itself is not consulted in this
    ''' body.
    ''' </summary>
    Public Sub Load(ServerName As String)
        Try
            ' The ID is recomputed on every call. It concatenates the hex MD5 of each collected
            ' value in dictionary order, so any identifier that appears, disappears or changes
            ' gives a different ID string.
            ThisLicense.ID = Function()
                                 Dim Info As Dictionary(Of String, String) = CompInfo.GetInfo()
                                 Dim Hasher As MD5
                                 Try
                                     ' Tries the CNG implementation first and falls back to the
                                     ' CryptoAPI provider if constructing it throws.
                                     Hasher = New MD5Cng()
                                 Catch
                                     Hasher = New MD5CryptoServiceProvider()
                                 End Try
                                 Dim sb As New StringBuilder()
                                 For Each Item As KeyValuePair(Of String, String) In Info
                                     sb.Append(NetworkConverter.GetHexString(Hasher.ComputeHash(Encoding.UTF8.GetBytes(Item.Value))))
                                 Next
                                 Return sb.ToString()
                             End Function

            Dim Filename As String = PersistVariables.ReadValue(REG_KEY_LICENSEPATH, IO.Path.Combine(PersistVariables.GetCommonFolder, TRIAL_FILENAME), True)
            ' An invalid or unsigned file, a missing file and ID setup errors all end up wrapped
            ' by the Catch below. The original exception is kept as the inner exception.
            If Not ThisLicense.Load(File.ReadAllBytes(Filename)) Then Throw New Exception("The activation key is not valid")

        Catch ex As Exception
            Throw New Exception("Cannot connect to Flow Collector", ex)
        End Try

    End Sub
    Public Function GetID() As String
        Return ThisLicense.ID.Invoke
    End Function
    Public Function Validate() As EnumVerifyResult
        Return ThisLicense.Verify()
    End Function

    Public Sub StartActivationLookup(ID As String)

    End Sub
    ''' <summary>
    ''' Writes the raw key bytes to the common folder, then records that path in HKLM. After this,
    ''' Load(ServerName) reads the uploaded key instead of the trial file. The registry write needs
    ''' HKLM write access and is not caught here.
    ''' </summary>
    Public Sub UploadKey(KeyContent As Byte())
        Dim FileName As String = IO.Path.Combine(PersistVariables.GetCommonFolder, ACTIVATIONKEY_FILENAME)
        Global.Logger.Debug(String.Format("Set key content from file: {0}", FileName))

        File.WriteAllBytes(FileName, KeyContent)
        PersistVariables.SaveValue(REG_KEY_LICENSEPATH, FileName, True)
    End Sub
    Public Function GetElement(Key As String) As String
        Try
            ' Any exception from the attribute lookup, such as an absent name, returns an empty
            ' string instead.
            Return ThisLicense.Key.Attributes(Key)
        Catch
            Return String.Empty
        End Try
    End Function
    Public Function GetExpireDate() As Date?
        Return ThisLicense.GetExpireDate()
    End Function
    Public Shared Function GetPublicKey() As String
        Return keydata
    End Function
    Friend Function Key() As ApplicationKey
        Return ThisLicense.Key
    End Function
End Class
