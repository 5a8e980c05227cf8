Imports System.IO
Imports System.Reflection
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.DatabaseVersion

Public Class TariscopeDbUpdateTests

    <Fact>
    Public Sub LastVersionIsTheTargetOfTheLastEmbeddedScript()
        Dim update As New TariscopeDbUpdate()

        Assert.Equal("238", update.GetLastVersion())
    End Sub

    <Fact>
    Public Sub EmbeddedScriptsFormOneUnbrokenChainInOrder()
        Dim update As New TariscopeDbUpdate()
        Dim field = GetType(TariscopeDbUpdate).GetField("lstResources", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim steps = CType(field.GetValue(update), SortedList).Keys.Cast(Of String)().Select(Function(k) k.Split("_"c)).ToList()

        ' Start walks the sorted list once, so each step must start where the one before ended.
        Assert.Equal("001", steps.First()(1))
        For i = 1 To steps.Count - 1
            Assert.Equal(steps(i - 1)(2), steps(i)(1))
        Next
        Assert.Equal(237, steps.Count)
    End Sub

    ''' <summary>
    ''' As the web server's start calls it. The stand-in holds no procedures, so reading the
    ''' version fails: Start logs why and reports a failed completion.
    ''' </summary>
    <Fact>
    Public Sub StartLogsTheErrorAndReportsAFailedCompletionWhenTheVersionCannotBeRead()
        Dim log = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "tsdbupgrade.log")
        Dim before = If(File.Exists(log), New FileInfo(log).Length, 0L)
        Dim events As New List(Of String)
        Using server As New SqlServerStandIn(), cn As New SqlConnection(server.ConnectionString)
            cn.Open()
            Dim update As New TariscopeDbUpdate()
            AddHandler update.UpgradeProgress, Sub(f, t) events.Add($"progress {f} {t}")
            AddHandler update.UpgradeComplete, Sub(failed) events.Add($"complete {failed}")
            update.InitCN(cn, server.ConnectionString)

            update.Start()
        End Using

        Assert.Equal({"complete True"}, events)
        Dim added As String
        Using stream As New FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            stream.Position = before
            added = New StreamReader(stream).ReadToEnd()
        End Using
        Assert.StartsWith("---Upgrade error ", added)
        Assert.Contains("ab_getproperty", added)
    End Sub

    ''' <summary>
    ''' The Unicode step of the upgrade from 094 passes its errors on, here a server it cannot reach,
    ''' so that the upgrade's Start logs them and reports a failed completion.
    ''' </summary>
    <Fact>
    Public Sub UnicodeMigrationPassesOnAServerItCannotReach()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim migration = Activator.CreateInstance(GetType(TariscopeDbUpdate).Assembly.GetType("QuataRo.Tariscope.DatabaseVersion.MigrateToUnicode"), True)
        migration.GetType().GetField("ConnectionString").SetValue(migration, $"Data Source=127.0.0.1,{port};User ID=sa;Password=x;Encrypt=False;Connect Timeout=2")

        Dim ex = Assert.Throws(Of TargetInvocationException)(Sub() migration.GetType().GetMethod("Start").Invoke(migration, Nothing))
        Assert.IsType(Of SqlException)(ex.InnerException)
    End Sub
End Class
