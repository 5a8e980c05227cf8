' Stores one LDAP-to-database synchronization profile, kept as an .xml file named after the
' profile in an AdSync folder under the common folder. GetProfiles lists the saved names,
' GetProfile loads one, SaveProfile writes the current instance back, and GetStandardMapping
' supplies a default field mapping. Every persisted property starts with a default, so a profile
' that fails to load comes back as a fresh default instance.
Imports System.IO
Imports System.Reflection
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.Common

<Serializable>
<Obfuscation(Exclude:=True)>
Public Class SyncronizeConfiguration

    ''' <summary>
    ''' Set once when the class is first used, so GetTariscopeCommonFolder is evaluated only at that
    ''' point.
    ''' </summary>
    Public Shared ReadOnly ConfigurationFolder As String = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder, "AdSync")
    ''' <summary>
    ''' Logs go into the same folder as the profile files.
    ''' </summary>
    Public Shared ReadOnly LogPath As String = ConfigurationFolder


    ''' <summary>
    ''' Profile names are file names without the .xml extension; Directory.GetFiles throws if the
    ''' folder does not exist.
    ''' </summary>
    Public Shared Function GetProfiles() As List(Of String)
        Return Directory.GetFiles(ConfigurationFolder, "*.xml").
               Select(Function(x) Path.GetFileNameWithoutExtension(x)).
               ToList
    End Function

    ''' <summary>
    ''' For example, "Main" maps to Main.xml in ConfigurationFolder.
    ''' </summary>
    Public Shared Function GetProfilePath(ByVal ProfileName As String) As String
        Return Path.Combine(ConfigurationFolder, $"{ProfileName}.xml")
    End Function

    Public Shared Function GetProfile(ByVal Name As String) As SyncronizeConfiguration
        ' Any failure, whether a missing file or bad content, is caught and yields a default
        ' instance, so callers cannot tell a lost profile from a new one.
        Try
            Return New SyncronizeConfiguration().FromXmlFile(GetProfilePath(Name))
        Catch
            Return New SyncronizeConfiguration
        End Try
    End Function

    ''' <summary>
    ''' Writes to the same path that GetProfile reads for this name.
    ''' </summary>
    Public Sub SaveProfile(ByVal Name As String)
        Me.ToXmlFile(GetProfilePath((Name)))
    End Sub

    Public Property LDAPServerName As String = ""
    Public Property LDAPRootDC As String = ""
    Public Property LDAPLogin As String = Environment.UserName
    Public Property LDAPPassword As String = ""
    Public Property RootEntries As New List(Of String)
    Public Property SQLConnectionString As String = ""
    Public Property TariscopeConnectionString As String = "Data Source=(local);Integrated Security=True;User ID=;Password="
    Public Property SQLRootDepartment As Integer = 0
    Public Property SQLPlaneID As Integer = 0
    Public Property SQLUseDNPlanes As Boolean = False
    Public Property ADAuthType As Integer = 1
    Public Property SQLSkipStandardFolders As Boolean = True
    Public Property SkipItemsWithoutExtensions As Boolean = False
    Public Property SkipItemsWithoutNumberingPlan As Boolean = False
    Public Property ChangeDepartment As Boolean = True
    Public Property UpdateOnly As Boolean = False
    Public Property RemoveCharactersFromNumber As Boolean = True
    ''' <summary>
    ''' Starts empty, because GetStandardMapping is not applied here.
    ''' </summary>
    Public Property Mapping As New List(Of MappingItem)

    ''' <summary>
    ''' Per-run counters, held as fields rather than properties and marked NonSerialized.
    ''' </summary>
    <NonSerialized>
    Public AbonentsAdded As Integer
    <NonSerialized>
    Public AbonentsUpdated As Integer

    ''' <summary>
    ''' Builds a new list on each call, so editing it does not affect later calls. Several entries
    ''' list comma-separated attribute names, the form GetAdMappedPropertyNames splits, and six
    ''' fields get an empty string.
    ''' </summary>
    Public Shared Function GetStandardMapping() As List(Of MappingItem)
        Return New List(Of MappingItem) From {
                        New MappingItem(SyncDatabaseField.DepartmentToken, "container,organizationalUnit"),
                        New MappingItem(SyncDatabaseField.DepartmentName, "Name"),
                        New MappingItem(SyncDatabaseField.AbonentName, "cn,sn,givenName,Name"),
                        New MappingItem(SyncDatabaseField.ZipCode, "postalCode"),
                        New MappingItem(SyncDatabaseField.City, "l"),
                        New MappingItem(SyncDatabaseField.Street, "streetAddress"),
                        New MappingItem(SyncDatabaseField.Flat, "physicalDeliveryOfficeName"),
                        New MappingItem(SyncDatabaseField.Email, "mail"),
                        New MappingItem(SyncDatabaseField.CreateDate, "whenCreated"),
                        New MappingItem(SyncDatabaseField.DisconnectDate, "accountExpires"),
                        New MappingItem(SyncDatabaseField.TelephoneNumber, "*Phone,mobile,telephoneNumber"),
                        New MappingItem(SyncDatabaseField.IPAddress, "networkAddress,msRADIUSFramedIPAddress"),
                        New MappingItem(SyncDatabaseField.AuxiliaryId, String.Empty),
                        New MappingItem(SyncDatabaseField.Description, "description"),
                        New MappingItem(SyncDatabaseField.Info, "info"),
                        New MappingItem(SyncDatabaseField.TariffPlan, String.Empty),
                        New MappingItem(SyncDatabaseField.ManagedBy, "managedBy"),
                        New MappingItem(SyncDatabaseField.employeeNumber, "employeeNumber"),
                        New MappingItem(SyncDatabaseField.MobileNumber, String.Empty),
                        New MappingItem(SyncDatabaseField.HomeNumber, String.Empty),
                        New MappingItem(SyncDatabaseField.OtherNumber, String.Empty),
                        New MappingItem(SyncDatabaseField.IPNumber, String.Empty)
                    }
    End Function

End Class
