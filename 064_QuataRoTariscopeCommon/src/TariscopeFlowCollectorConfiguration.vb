' Fixed identifiers for the flow collector service: service name, profile name and executable
' path; never instantiated.
Imports System.IO

Public Class TariscopeFlowCollectorConfiguration

    Public Const ServiceName As String = "TSNFCOLLECTOR"
    Public Const ProfileName As String = "tariscope"
    Public Shared ReadOnly ServiceFullPath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "tsNetFlowCollector.exe")


    Private Sub New()
    End Sub
End Class
