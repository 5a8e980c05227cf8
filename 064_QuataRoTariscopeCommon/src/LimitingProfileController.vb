' Manages limiting-service profiles. Each profile is an XML file named after the profile in
' ConfigPath, and each has a Windows service named with the TSLIMITING. prefix. Add and AddCopy
' pick a free name and write the file. Rename and DeleteProfile first stop and uninstall the
' profile's service, then move or delete the file; Rename reinstalls the service afterwards. The
' registry key under HKLM is checked alongside the folder when profiles are listed or their
' existence tested. GetConfiguration and SaveConfiguration convert between the file text and a
' LimitingServiceConfiguration through its FromXml and ToXml.
Imports QuataRo.Shared.Extensions
Imports QuataRo.Shared.Components
Imports Microsoft.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports Microsoft.Win32

''' <summary>
''' Instance members touch the shared folder and registry key; most members are Shared, so profiles
''' can be handled without an instance.
''' </summary>
Public Class LimitingProfileController


#Region "Private"

    ''' <summary>
    ''' Registry key under HKLM whose value names are also listed as profile names by Enumerate and
    ''' Exists.
    ''' </summary>
    Private Const ObserverProfilePath = "SOFTWARE\QuataRo\Tariscope\Limiting\Profiles"

    Private Const ProfileExtension = ".xml"

    Private Const DefaultProfileName = "Profile"

#End Region

#Region "Public"

    ''' <summary>
    ''' The service executable is expected to sit in the same folder as the assembly containing this
    ''' class.
    ''' </summary>
    Public Const Service_Executable_FileName = "QuataRo.Tariscope.Limitingsvc.exe"
    Public Shared ReadOnly ServiceFullPath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), Service_Executable_FileName)
    Public Shared ReadOnly ConfigPath As String = Path.Combine(Common.TariscopeCommonPath.GetTariscopeCommonFolder(), "LimitingConfigs")


    ''' <summary>
    ''' Service names are this prefix plus the profile name, for example "Main" gives
    ''' "TSLIMITING.Main".
    ''' </summary>
    Public Const ServiceNamePrefix As String = "TSLIMITING."

    Public Shared Function GetServiceName(ProfileName As String) As String
        Return ServiceNamePrefix & ProfileName
    End Function

#End Region

#Region "Public - Profile files function"
    ''' <summary>
    ''' The name is not validated here, so for example "Main" maps to ConfigPath\Main.xml.
    ''' </summary>
    Public Shared Function GetProfileFile(ProfileName As String) As String
        Return Path.Combine(ConfigPath, ProfileName + ProfileExtension)
    End Function

    ''' <summary>
    ''' Both setup steps swallow their errors, so construction succeeds even without rights to
    ''' create the folder or the HKLM key.
    ''' </summary>
    Public Sub New()
        Try
            If Not Directory.Exists(ConfigPath) Then
                Directory.CreateDirectory(ConfigPath)
            End If
        Catch
        End Try
        ' The created key is only needed to exist, so it is disposed at once; the null-conditional
        ' skips Dispose when no key is returned.
        Try
            Registry.LocalMachine.CreateSubKey(ObserverProfilePath)?.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Registry value names come first, then XML files whose base name is not listed yet, so a
    ''' name present in both is listed once. If the registry key is missing, only the files are
    ''' listed.
    ''' </summary>
    Public Function Enumerate() As List(Of LimitingServiceProfile)
        Dim retval As New List(Of LimitingServiceProfile)
        Try
            If Not Directory.Exists(ConfigPath) Then
                Directory.CreateDirectory(ConfigPath)
            End If
        Catch
        End Try
        Try
            ' Registry values are added first so that a file with the same base name is skipped
            ' below rather than listed twice.
            Using ProfileRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ObserverProfilePath, False)
                If ProfileRegKey IsNot Nothing Then
                    For Each s As String In ProfileRegKey.GetValueNames()
                        retval.Add(New LimitingServiceProfile(s))
                    Next
                End If
            End Using
            For Each s In Directory.GetFiles(ConfigPath, "*" & ProfileExtension)
                Dim LSP As New LimitingServiceProfile(Path.GetFileNameWithoutExtension(s))
                If Not retval.Exists(Function(p) p.Name = LSP.Name) Then
                    retval.Add(LSP)
                End If
            Next
        Catch ex As Exception
        End Try
        ' If an error occurs part way, the profiles gathered up to that point are still returned.
        Return retval
    End Function

    Public Shared Sub DeleteProfile(ProfileName As String)
        Dim ServiceName = GetServiceName(ProfileName)
        Try
            Dim Stopped As Boolean
            ' A running service must be stopped and confirmed stopped before it is uninstalled and
            ' its profile removed.
            If ServiceInstallerAPI.IsServiceRunning(ServiceName) Then
                ServiceInstallerAPI.StopService(ServiceName)
                Stopped = ServiceInstallerAPI.WaitForStatus(ServiceName, ServiceControllerStatus.Stopped)
            Else
                Stopped = True
            End If
            If Stopped Then
                ServiceInstallerAPI.UnInstallService(ServiceName)
                If IsRegistryProfile(ProfileName) Then
                    Using ProfileRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ObserverProfilePath, True)
                        ProfileRegKey.DeleteValue(ProfileName)
                    End Using
                Else
                    File.Delete(GetProfileFile(ProfileName))
                End If
            Else
                ' This exception is caught by the Catch below and wrapped, so every failure
                ' reaches the caller as the CannotDeleteProfile2 message with the original
                ' exception as InnerException.
                Throw New Exception(String.Format(My.Resources.ObserverProfile.CannotDeleteProfile, ProfileName))
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(My.Resources.ObserverProfile.CannotDeleteProfile2, ProfileName, ex.Message), ex)
        End Try
    End Sub

    Public Function Add(ConnectionString As String, Optional PBXID As Integer = -1, Optional NameBase As String = "") As LimitingServiceProfile
        Dim ProfileName = NameBase
        Dim lc As New LimitingServiceConfiguration()
        ' Each character that is invalid in a file name becomes "_", because the name becomes the
        ' XML file name and part of the service name.
        Path.GetInvalidFileNameChars().ToList.ForEach(Sub(itm)
                                                          ProfileName = ProfileName.Replace(itm, "_")
                                                      End Sub)
        If ProfileName = String.Empty Then

            ProfileName = DefaultProfileName

        End If
        ' Numbering starts with no suffix. If "Profile" and "Profile1" already exist, the loop
        ' stops at i = 2 and the new name is "Profile2".
        Dim i = 0
        Do While Exists(ProfileName & If(i = 0, String.Empty, i.ToString()))
            i += 1
        Loop
        ' The caller's connection string is kept, with only ApplicationName replaced, before it is
        ' stored in the new configuration.
        Dim csb As New SqlConnectionStringBuilder(ConnectionString) With {.ApplicationName = "Tariscope Limiting Service"}
        Dim NewProfileName = ProfileName & If(i = 0, String.Empty, i.ToString())
        lc.EquipmentId = PBXID
        lc.TariscopeConnectionString = csb.ConnectionString
        SaveConfiguration(NewProfileName, lc)
        Return New LimitingServiceProfile(NewProfileName)
    End Function

    ''' <summary>
    ''' Returns False for every name, so the registry branches in this class are not taken and
    ''' profile text always goes through the XML file.
    ''' </summary>
    Public Shared Function IsRegistryProfile(ProfileName As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The executable path is quoted and the profile name is passed as its argument, e.g.
    ''' "...\QuataRo.Tariscope.Limitingsvc.exe" Main. If the service already exists, it is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub InstallService(ProfileName As String)
        Dim ServiceName = GetServiceName(ProfileName)
        Dim ImagePath = """" + ServiceFullPath + """ " + ProfileName
        ' All profiles share one display name; the service name and this description carry the
        ' profile name.
        Dim Desc = String.Format("Tariscope limiting service {0}", ProfileName)
        Dim DisplayName = "Tariscope Limiting Service"
        If Not ServiceInstallerAPI.IsServiceInstalled(ServiceName) Then
            ServiceInstallerAPI.InstallService(ImagePath, ServiceName, DisplayName, Nothing, Nothing, Desc)
        End If
    End Sub

    Public Function AddCopy(ProfileName As String, Optional FromTree As Boolean = False) As LimitingServiceProfile
        Dim cn = ProfileName
        ' Unlike Add, suffixes start at 1, so copying "Main" gives "Main1", or "Main2" if "Main1"
        ' already exists.
        Dim i = 1

        Do While Exists(cn & i)
            i += 1
        Loop
        ' The source text comes from ReadProfile, which yields an empty string if the source
        ' cannot be read, so the copy is then written empty.
        SaveProfile(cn & i, ReadProfile(ProfileName), IsRegistryProfile(ProfileName))
        Return New LimitingServiceProfile(cn & i)
    End Function

    Public Function Rename(ProfileName As String, NewProfileName As String)
        Dim IsInstalled = False
        ' Names differing only in letter case count as the same, and True is returned with nothing
        ' changed.
        If String.Compare(ProfileName, NewProfileName, True) = 0 Then
            Return True
        Else
            If Exists(NewProfileName) Then
                Return False
            Else
                Dim ServiceName = GetServiceName(ProfileName)
                Dim NewServiceName = GetServiceName(ProfileName)
                Try
                    ' A status cast to -1 is taken to mean that no service is installed, so
                    ' stopping and uninstalling are skipped for it.
                    Dim Status As ServiceControllerStatus = ServiceInstallerAPI.ServiceStatus(ServiceName)
                    If Status <> ServiceControllerStatus.Stopped AndAlso CInt(Status) <> -1 Then
                        If Not ServiceInstallerAPI.StopService(ServiceName) Then
                            Return False
                        End If
                        If Not ServiceInstallerAPI.WaitForStatus(ServiceName, ServiceControllerStatus.Stopped) Then
                            Return False
                        End If
                    End If
                    ' The service is reinstalled under the new name only if it was installed
                    ' before the rename, recorded in IsInstalled.
                    If CInt(Status) <> -1 Then
                        IsInstalled = True
                        ServiceInstallerAPI.UnInstallService(ServiceName)
                    End If
                    If IsRegistryProfile(ProfileName) Then
                        Dim ProfileRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ObserverProfilePath, True)
                        SaveProfile(NewProfileName, ReadProfile(ProfileName), True)
                        DeleteProfile(ProfileName)
                    Else
                        ' The file is moved rather than copied, so the old name no longer exists
                        ' once the move succeeds.
                        Dim ProfileFileName = GetProfileFile(ProfileName)
                        Dim NewProfileFileName = GetProfileFile(NewProfileName)
                        ' If this throws, the service is installed again under the old
                        ' name and False is returned.
                        Try
                            File.Move(ProfileFileName, NewProfileFileName)
                        Catch
                            If IsInstalled Then
                                InstallService(ProfileName)
                            End If
                            Throw
                        End Try
                    End If
                    If IsInstalled Then
                        InstallService(NewProfileName)
                    End If
                    Return True
                Catch ex As Exception
                    ' Any failure after the checks above, including stop or uninstall errors, is
                    ' reported only as False.
                    Return False
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' Creates the target folder if it is missing and overwrites any existing file with the same
    ''' name.
    ''' </summary>
    Public Shared Sub SaveProfile(ProfileName As String, ProfileText As String, SaveRegistry As Boolean)
        Dim FileName = GetProfileFile(ProfileName)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllText(FileName, ProfileText)
    End Sub

    ''' <summary>
    ''' Any read error, such as a missing file, yields an empty string instead of an exception.
    ''' </summary>
    Public Shared Function ReadProfile(ProfileName As String) As String
        Try
            If IsRegistryProfile(ProfileName) Then
                Using ProfileRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ObserverProfilePath, False)
                    Return ProfileRegKey.GetValue(ProfileName).ToString()
                End Using
            Else
                Return File.ReadAllText(GetProfileFile(ProfileName))
            End If
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Opens the key created by the constructor; a name is found if it is a registry value name or
    ''' if its XML file exists.
    ''' </summary>
    Public Shared Function Exists(ProfileName As String) As Boolean
        Using ProfileRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ObserverProfilePath, False)
            If New List(Of String)(ProfileRegKey.GetValueNames()).Contains(ProfileName) Then
                Return True
            End If
        End Using
        Return File.Exists(GetProfileFile(ProfileName))
    End Function


#End Region

#Region "Public - Strongly typed read/save"

    ''' <summary>
    ''' Converts the profile text read by ReadProfile into a configuration object through FromXml.
    ''' </summary>
    Public Shared Function GetConfiguration(ProfileName As String) As LimitingServiceConfiguration

        Return New LimitingServiceConfiguration().FromXml(ReadProfile(ProfileName))
    End Function

    ''' <summary>
    ''' Writes the configuration's XML form to the profile's file through SaveProfile.
    ''' </summary>
    Public Shared Sub SaveConfiguration(ProfileName As String, config As LimitingServiceConfiguration)
        SaveProfile(ProfileName, config.ToXml(), True)
    End Sub
#End Region

End Class


''' <summary>
''' Holds only the profile name; the configuration itself is loaded separately through
''' GetConfiguration.
''' </summary>
Public Class LimitingServiceProfile
    Public Name As String
    Public Sub New()

    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub
End Class

''' <summary>
''' Settings of one limiting service, stored as the XML text of its profile.
''' </summary>
<Serializable()>
Public Class LimitingServiceConfiguration

    ''' <summary>
    ''' The action lists created here start empty, so callers can add to them directly;
    ''' DatabaseUnavailableAction is not set here.
    ''' </summary>
    Public Sub New()

        WindowsLog = False
        EquipmentId = 0
        OpenPortAction = New List(Of MediationAction)
        ClosePortAction = New List(Of MediationAction)
        SetSubscriberCosAction = New List(Of MediationAction)
        PeriodicAction = New List(Of MediationAction)
        NewCallAction = New List(Of MediationAction)
        DepartmentRestrictionChangedAction = New List(Of MediationAction)
        PeriodicActionInterval = 60000
        SubscribersAutoConnectPeriod = AutoCreatePeriod.EveryMonth
        ' The first automatic subscriber connection is due from the moment the object is created.
        NextSubscribersAutoConnect = DateTime.Now
        DataSourceType = "File"
        LogLevel = LogLevels.Warnings
        DataSourceReconnectInterval = 5000
    End Sub
    Public EquipmentId As Integer
    Public DataSourceType As String

    Public DataSourceConfiguration As String = String.Empty
    Public DataSourceReconnectInterval As Integer
    Public TariscopeConnectionString As String = String.Empty
    ''' <summary>
    ''' NonSerialized keeps this field out of runtime serialization of the object.
    ''' </summary>
    <NonSerialized> Public DatabaseConnectionString As String = String.Empty
    Public OpenPortAction As List(Of MediationAction)
    Public ClosePortAction As List(Of MediationAction)
    Public PeriodicAction As List(Of MediationAction)
    Public DatabaseUnavailableAction As List(Of MediationAction)

    Public NewCallAction As List(Of MediationAction)
    Public SetSubscriberCosAction As List(Of MediationAction)
    Public DepartmentRestrictionChangedAction As List(Of MediationAction)

    Public PeriodicActionInterval As Integer
    Public NextSubscribersAutoConnect As DateTime
    Public SubscribersAutoConnectPeriod As AutoCreatePeriod

    Public LogLevel As LogLevels
    Public WindowsLog As Boolean
End Class


''' <summary>
''' One action run by the service, with its type, script path and conditions.
''' </summary>
<Serializable()>
Public Class MediationAction

    Public Sub New()

        ' New actions default to the "script" type with an empty script path; Conditions is left
        ' unset.
        Type = "script"
        ScriptPath = String.Empty
    End Sub

    Public Type As String
    Public ScriptPath As String
    Public Conditions As List(Of MediationActionCondition)
End Class

''' <summary>
''' One condition, made of a field name, a comparison operand from MediationConditionOperand and a
''' value kept as text.
''' </summary>
<Serializable()>
Public Class MediationActionCondition
    Public Field As String
    Public Operand As MediationConditionOperand
    Public Value As String
End Class

''' <summary>
''' Observer settings stored through ConfigurationBase; unlike the limiting configuration, all seven
''' action lists are created empty.
''' </summary>
<Serializable()>
Public Class ObserverConfiguration
    Inherits ConfigurationBase(Of ObserverConfiguration)

    Public Sub New()
        EquipmentId = 0
        ' CDR files go by default to a Tariscope folder under the machine-wide application data
        ' folder.
        CdrPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Tariscope")
        NewFilePeriod = AutoCreatePeriod.EveryMonth
        OpenPortAction = New List(Of MediationAction)
        ClosePortAction = New List(Of MediationAction)
        SetSubscriberCosAction = New List(Of MediationAction)
        PeriodicAction = New List(Of MediationAction)
        NewCallAction = New List(Of MediationAction)
        DepartmentRestrictionChangedAction = New List(Of MediationAction)
        DatabaseUnavailableAction = New List(Of MediationAction)
        PeriodicActionInterval = 60000
        SubscribersAutoConnectPeriod = AutoCreatePeriod.EveryMonth
        NextSubscribersAutoConnect = DateTime.Now
        DataSourceType = "File"
        LogLevel = LogLevels.Warnings
        DataSourceReconnectInterval = 5000
    End Sub
    Public EquipmentId As Integer
    ''' <summary>
    ''' Not set in the constructor, so it stays Nothing until it is assigned or loaded.
    ''' </summary>
    Public AdditionalEquipment As List(Of Integer)
    Public CdrPath As String
    Public NewFilePeriod As AutoCreatePeriod
    Public DataSourceType As String
    Public DataSourceConfiguration As String = String.Empty
    Public DataSourceReconnectInterval As Integer
    Public TariscopeConnectionString As String = String.Empty
    Public PeriodicActionInterval As Integer
    Public NextSubscribersAutoConnect As DateTime
    Public SubscribersAutoConnectPeriod As AutoCreatePeriod
    Public LogLevel As LogLevels
    Public IsRemote As Boolean
    Public OpenPortAction As List(Of MediationAction)
    Public ClosePortAction As List(Of MediationAction)
    Public PeriodicAction As List(Of MediationAction)
    Public DatabaseUnavailableAction As List(Of MediationAction)

    Public NewCallAction As List(Of MediationAction)
    Public SetSubscriberCosAction As List(Of MediationAction)
    Public DepartmentRestrictionChangedAction As List(Of MediationAction)

    ''' <summary>
    ''' Only DataSourceConfiguration is encrypted; the field name is passed to the base class
    ''' Encrypt along with the value.
    ''' </summary>
    Public Overrides Sub Encrypt()
        DataSourceConfiguration = Encrypt(DataSourceConfiguration, "DataSourceConfiguration")
    End Sub

    ''' <summary>
    ''' Reverses Encrypt on the same field, again passing its name to the base class.
    ''' </summary>
    Public Overrides Sub Decrypt()
        DataSourceConfiguration = Decrypt(DataSourceConfiguration, "DataSourceConfiguration")
    End Sub
End Class
