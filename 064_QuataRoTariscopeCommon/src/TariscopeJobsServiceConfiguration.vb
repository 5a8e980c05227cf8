' Persists the jobs service settings as a single tsjobs.xml in the common Tariscope folder and
' names the scheduler service and its executable beside this assembly. GetProfile reads that file
' and SaveProfile overwrites it, so both always use ConfigurationPath. The shared Instance field
' is not assigned in this class.
Imports System.IO
Imports System.Reflection

<Serializable()>
Public Class TariscopeJobsServiceConfiguration
    Public Shared ReadOnly ConfigurationPath As String = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "tsjobs.xml")
    Public Shared ReadOnly ServiceFullPath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "tsshedulersvc.exe")

    Public Const ServiceName As String = "TSSHEDULE"
    Public Const ProfileName As String = "Sheduler"
    ''' <summary>
    ''' The log folder is the same common folder that holds tsjobs.xml.
    ''' </summary>
    Public Shared ReadOnly LogPath As String = TariscopeCommonPath.GetTariscopeCommonFolder

    Public Shared Instance As TariscopeJobsServiceConfiguration

    Public Shared Function GetProfile() As TariscopeJobsServiceConfiguration
        Try
            ' Any read error is swallowed and the defaults below are returned: a local
            ' integrated-security connection string, Notice logging and an interval of 5000.
            Return Serializer.FromXMLFile(Of TariscopeJobsServiceConfiguration)(New TariscopeJobsServiceConfiguration(), ConfigurationPath)
        Catch
            Return New TariscopeJobsServiceConfiguration
        End Try

    End Function

    Public Sub SaveProfile()
        Serializer.ToXMLFile(Of TariscopeJobsServiceConfiguration)(Me, ConfigurationPath)
    End Sub

    Public Property TariscopeConnectionString As String = "Data Source=(local);Integrated Security=True;User ID=;Password=;Asynchronous Processing=True;Application name=Tariscope Jobs"
    Public Property LogLevel As LogLevels = LogLevels.Notice
    Public Property FetchJobsInterval As Integer = 5000
End Class
