Imports System.ServiceProcess

Public Class ServiceInstallerAPITests

    <Fact>
    Public Sub StatusTextsComeFromTheServiceControlResources()
        ' Status text, install-button text and action text are three separate lookups keyed by the
        ' same ServiceControllerStatus. A running service maps to the action Stop.
        Assert.Equal("Running", ServiceInstallerAPI.GetStatusText(ServiceControllerStatus.Running))
        ' -1 is the sentinel for a service that cannot be found.
        Assert.Equal("Not installed", ServiceInstallerAPI.GetStatusText(CType(-1, ServiceControllerStatus)))
        ' The not-found sentinel gets Install as its install text.
        Assert.Equal("Install", ServiceInstallerAPI.GetServiceInstallText(CType(-1, ServiceControllerStatus)))
        Assert.Equal("Stop", ServiceInstallerAPI.GetServiceActionText(ServiceControllerStatus.Running))
    End Sub

End Class
