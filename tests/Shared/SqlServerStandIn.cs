using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;

/// <summary>
/// Starts the SQL Server stand-in (stubs/SqlServer, built with the solution, empty answers) on a
/// free port and stops it when disposed. Shared by the C# test projects that link this file.
/// </summary>
public class SqlServerStandIn : IDisposable
{
    private readonly Process process;
    public string ConnectionString { get; }

    public SqlServerStandIn()
    {
        var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
        while (dir != null && !Directory.Exists(Path.Combine(dir.FullName, "stubs", "SqlServer")))
            dir = dir.Parent;
        string dll = dir == null ? null : Directory.GetFiles(Path.Combine(dir.FullName, "stubs", "SqlServer", "bin"), "SqlServer.dll", SearchOption.AllDirectories).FirstOrDefault();
        if (dll == null) throw new FileNotFoundException("Build stubs/SqlServer first.");
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        process = Process.Start(new ProcessStartInfo("dotnet", $"\"{dll}\" {port}") { UseShellExecute = false, RedirectStandardOutput = true });
        process.StandardOutput.ReadLine();
        ConnectionString = $"Data Source=127.0.0.1,{port};Initial Catalog=Tariscope;User ID=sa;Password=x;Encrypt=False;Connect Timeout=10";
    }

    public void Dispose()
    {
        if (!process.HasExited) process.Kill();
        process.Dispose();
    }
}
