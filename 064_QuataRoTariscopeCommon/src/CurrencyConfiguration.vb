' Stores named currency profiles as XML files, one file per profile name, in a CurrencyProfile
' folder beside the executing assembly unless SetConfigurationFolder moves it. GetProfiles lists
' the names, while GetProfile and SaveProfile round-trip a whole CurrencyConfiguration through
' Serializer using the same path rule from GetProfilePath. ConfigurationFolder is shared state, so
' it must be redirected before any profile is read or written.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization

<Serializable()>
<ObfuscationAttribute(Exclude:=True)>
Public Class CurrencyItem
    Public Property Url As String = ""
    Public Property CurrencyCode As String = ""
    Public Property Startkey1 As String = ""
    Public Property Startkey2 As String = ""
    Public Property RegExMatch As String = ""
    Public Property EndKey As String = ""
    ''' <summary>
    ''' Defaults to "." as the decimal separator and a factor of 1.
    ''' </summary>
    Public Property FloatingPointChar As String = "."
    Public Property Factor As Double = 1
End Class

<Serializable()>
<XmlRoot("Settings")>
<ObfuscationAttribute(Exclude:=True)>
Public Class CurrencyConfiguration
    Public Shared ConfigurationFolder As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "CurrencyProfile")

    Public Shared Function GetProfilePath(ProfileName As String) As String
        Return Path.Combine(ConfigurationFolder, $"{ProfileName}.xml")
    End Function
    Public Shared Function GetProfiles() As List(Of String)
        ' Not guarded like GetProfile: a missing folder throws from Directory.GetFiles. A file
        ' "eur.xml" is listed as "eur".
        Return Directory.GetFiles(ConfigurationFolder, "*.xml").Select(Function(x) Path.GetFileNameWithoutExtension(x)).ToList()
    End Function
    Public Shared Function GetProfile(ByVal Name As String) As CurrencyConfiguration
        Try
            ' Any failure, such as a missing or unreadable file, yields a fresh instance whose
            ' Elements is Nothing.
            Return Serializer.FromXMLFile(Of CurrencyConfiguration)(New CurrencyConfiguration(), GetProfilePath(Name))
        Catch
            Return New CurrencyConfiguration
        End Try

    End Function

    Public Sub SaveProfile(Name As String)
        Serializer.ToXMLFile(Of CurrencyConfiguration)(Me, GetProfilePath(Name))
    End Sub

    Public Shared Sub SetConfigurationFolder(root As String)
        ' The root is the parent, so "root" becomes "root\CurrencyProfile", matching the default
        ' layout.
        ConfigurationFolder = Path.Combine(root, "CurrencyProfile")
    End Sub

    Public Property Elements As List(Of CurrencyItem)


    ''' <summary>
    ''' Proxy for HTTP Access
    ''' </summary>
    Public Property UseProxy As Boolean

    Public Property ProxyURL As String
    Public Property ProxyUser As String
    Public Property ProxyPassword As String
End Class
