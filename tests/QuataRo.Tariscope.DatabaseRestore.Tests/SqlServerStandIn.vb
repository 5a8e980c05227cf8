Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer, built with the solution) on a free port for
''' one test and stops it after.
''' </summary>
Friend NotInheritable Class SqlServerStandIn
    Implements IDisposable

    Private ReadOnly process As Process
    Public ReadOnly Property ConnectionString As String

    Public Sub New()
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test output folder until a parent holds stubs/SqlServer.
        Do Until dir Is Nothing OrElse Directory.Exists(Path.Combine(dir.FullName, "stubs", "SqlServer"))
            dir = dir.Parent
        Loop
        ' SqlServer.dll is searched for at any depth under bin, and the first match is used.
        Dim dll = If(dir Is Nothing, Nothing, Directory.GetFiles(Path.Combine(dir.FullName, "stubs", "SqlServer", "bin"), "SqlServer.dll", SearchOption.AllDirectories).FirstOrDefault())
        If dll Is Nothing Then Throw New FileNotFoundException("Build stubs/SqlServer first.")
        ' Port 0 makes the OS pick a free port; the listener is then stopped so the child process
        ' can bind that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        process = Process.Start(New ProcessStartInfo("dotnet", $"""{dll}"" {port}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the process writes its first line, which is taken as the sign that it is
        ' listening.
        process.StandardOutput.ReadLine()
        ConnectionString = $"Data Source=127.0.0.1,{port};User ID=sa;Password=x;Encrypt=False;Connect Timeout=10"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only a process that is still running is killed.
        If Not process.HasExited Then process.Kill()
        process.Dispose()
    End Sub
End Class
