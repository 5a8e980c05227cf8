Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports QuataRo.Shared.DataSources
Imports QuataRo.Shared.Extensions

''' <summary>
''' Each test opens a real source on loopback or in a temp folder and collects what it raises. Close
''' runs in Finally, so a failed assert leaves no listener or folder behind.
''' </summary>
Public Class ConnectorTests

    ''' <summary>Collects what a source raises through ReceiveData.</summary>
    Private Class Receiver
        ''' <summary>
        ''' A BlockingCollection lets the handler add chunks from whatever thread raises ReceiveData
        ''' while the test thread blocks in TryTake.
        ''' </summary>
        Public ReadOnly Chunks As New BlockingCollection(Of Byte())
        Public Sub New(source As StreamDataSource)
            ' The handler is attached in the constructor, so a Receiver must exist before the
            ' source is opened to catch the first chunks.
            AddHandler source.ReceiveData, Sub(s, e) Chunks.Add(e.Data)
        End Sub

        ''' <summary>Waits until the text received so far contains expected; returns that text.</summary>
        Public Function WaitFor(expected As String, Optional seconds As Integer = 10) As String
            Dim text As New StringBuilder
            ' The deadline is fixed once, so the total wait is capped at seconds however many
            ' chunks arrive. Each TryTake only gets the time still left.
            Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
            Do While Not text.ToString().Contains(expected)
                Dim chunk As Byte() = Nothing
                Dim left = deadline - DateTime.UtcNow
                ' The wait ends when time runs out or no chunk comes in the remaining time. The
                ' caller then gets the partial text, and its assertion reports what actually
                ' arrived.
                If left <= TimeSpan.Zero OrElse Not Chunks.TryTake(chunk, left) Then Exit Do
                text.Append(Encoding.UTF8.GetString(chunk))
            Loop
            Return text.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Port 0 lets the OS pick a free port, and stopping the listener releases it for a source to
    ''' bind. Nothing holds it in between.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Reads until expected appears, the peer closes (Read returns 0) or a read fails. Everything
    ''' read so far is returned, so callers can assert either presence or absence.
    ''' </summary>
    Private Shared Function ReadUntil(stream As NetworkStream, expected As String) As String
        Dim text As New StringBuilder
        Dim buffer(1023) As Byte
        ' A Read that exceeds 5000 ms throws IOException, which also ends the loop, so a silent
        ' peer cannot hang the test.
        stream.ReadTimeout = 5000
        Do While Not text.ToString().Contains(expected)
            Dim n As Integer
            Try
                n = stream.Read(buffer, 0, buffer.Length)
            Catch ex As IOException
                Exit Do ' closed by the server
            End Try
            If n = 0 Then Exit Do
            text.Append(Encoding.UTF8.GetString(buffer, 0, n))
        Loop
        Return text.ToString()
    End Function

    <Fact>
    Public Sub Factory_FindsTheConnectorsBesideIt()
        ' Collects the InterfaceName of every source GetAll returns. Each listed name must be
        ' among them; extra names do not fail the test.
        Dim names = DataSourceFactory.GetAll().Select(Function(x) x.InterfaceName).ToList()

        For Each name In {"File", "FTP Client", "FTP Server", "SFTP Client", "SFTP Server", "MySql", "MsSql", "TCP", "TCP Client", "UDP", "SSH Client", "Alcatel OXO"}
            Assert.Contains(name, names)
        Next
        Assert.Equal("UDP", DataSourceFactory.Get("UDP").InterfaceName)
        ' Get is expected to throw InvalidOperationException for an unknown name rather than
        ' return Nothing.
        Assert.Throws(Of InvalidOperationException)(Function() DataSourceFactory.Get("no such source"))
    End Sub

    <Fact>
    Public Sub FileSource_DeliversNewFilesFromTheFolder()
        ' A unique folder per run keeps files left by earlier runs out of the source's view.
        Dim folder = Path.Combine(Path.GetTempPath(), "ds-file-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "calls.cdr"), "2024-01-01;100;200;35" & vbCrLf)
        ' skip.txt does not match *.cdr. The exact equality below therefore also proves it was
        ' never delivered.
        File.WriteAllText(Path.Combine(folder, "skip.txt"), "not matching the mask")
        ' LastDate lies well before the files were written, so calls.cdr counts as new on the
        ' first scan.
        Dim source As New FileClientSource With {
            .Configuration = New FileClientSourceSettings With {.FolderName = folder, .FileMask = "*.cdr", .LastDate = New Date(2000, 1, 1)}.ToString()
        }
        Dim received As New Receiver(source)
        Try
            source.Open()
            Dim text = received.WaitFor("100;200;35")
            ' Equal rather than Contains: the delivered text must be exactly the matching file's
            ' content, nothing more.
            Assert.Equal("2024-01-01;100;200;35" & vbCrLf, text)
            Assert.True(source.IsOpened())
        Finally
            ' Close runs before the folder the source reads is deleted.
            source.Close()
            Directory.Delete(folder, True)
        End Try
        ' Checked after Finally, so IsOpened must report false once Close has run.
        Assert.False(source.IsOpened())
    End Sub

    <Fact>
    Public Sub TcpServer_AsksLoginAndPasswordThenDeliversData()
        Dim port As Integer, source As TCPServerSource = Nothing, received As Receiver = Nothing
        ' FreePort releases the port, so something else may bind it before Open does. A
        ' SocketException then retries with a new port, and the When filter lets the fifth failure
        ' propagate.
        For attempt = 1 To 5 ' another test may take the free port before the source binds it
            port = FreePort()
            source = New TCPServerSource With {
                .Configuration = New TCPServerSourceSettings With {.Port = port, .Login = "pbx", .Password = "secret"}.ToString()
            }
            ' A new Receiver for each attempt, attached to that attempt's source.
            received = New Receiver(source)
            Try
                source.Open()
                Exit For
            Catch ex As SocketException When attempt < 5
            End Try
        Next
        Try
            ' A wrong password closes the connection and nothing reaches the host.
            Using bad As New TcpClient("127.0.0.1", port)
                Dim s = bad.GetStream()
                ReadUntil(s, "Login:")
                ' A bare CR ends each answer to the server's prompts.
                s.Write(Encoding.UTF8.GetBytes("PBX" & vbCr))
                ReadUntil(s, "Password:")
                s.Write(Encoding.UTF8.GetBytes("wrong" & vbCr))
                Assert.DoesNotContain("Welcome", ReadUntil(s, "Welcome"))
            End Using

            Using client As New TcpClient("127.0.0.1", port)
                Dim s = client.GetStream()
                ReadUntil(s, "Login:")
                s.Write(Encoding.UTF8.GetBytes("pbx" & vbCr))
                ReadUntil(s, "Password:")
                s.Write(Encoding.UTF8.GetBytes("secret" & vbCr))
                Assert.Contains("Welcome", ReadUntil(s, "Welcome"))
                ' Lines sent after Welcome are expected to reach ReceiveData byte for byte,
                ' including CRLF.
                s.Write(Encoding.UTF8.GetBytes("CALL 100 200" & vbCrLf))
                Assert.Equal("CALL 100 200" & vbCrLf, received.WaitFor("CALL 100 200" & vbCrLf))
            End Using
        Finally
            source.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TcpClient_AnswersThePromptsThenDeliversData()
        ' The test plays the host: a listener on a free port, which the source connects to on
        ' Open.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim source As New TCPClientSource With {
            .Configuration = New TCPClientSourceSettings With {.Host = "127.0.0.1", .Port = port, .Login = "pbx", .Password = "secret"}.ToString()
        }
        Dim received As New Receiver(source)
        Try
            source.Open()
            ' AcceptTcpClient blocks until the opened source connects.
            Using pbx = listener.AcceptTcpClient()
                Dim s = pbx.GetStream()
                s.Write(Encoding.UTF8.GetBytes("login: "))
                ' The prompts here are lower case. The source is expected to answer each one with
                ' exactly the configured value plus CR.
                Assert.Equal("pbx" & vbCr, ReadUntil(s, vbCr))
                s.Write(Encoding.UTF8.GetBytes("password: "))
                Assert.Equal("secret" & vbCr, ReadUntil(s, vbCr))
                ' After the password everything from the PBX is call data.
                s.Write(Encoding.UTF8.GetBytes("CDR 100 200" & vbCrLf))
                ' WaitFor stops at the first CRLF, so the data must arrive without extra bytes in
                ' front of it.
                Assert.Equal("CDR 100 200" & vbCrLf, received.WaitFor(vbCrLf))
            End Using
        Finally
            source.Close()
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub UdpServer_DeliversEachDatagramWithLineEnd_AlsoAfterAnEmptyOne()
        Dim port As Integer
        ' Binding a UdpClient to port 0 picks a free UDP port, and disposing the client frees it
        ' for the source.
        Using probe As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            port = CType(probe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
        Dim source As New UDPServerSource With {
            .Configuration = New UDPServerSourceSettings With {.Port = port}.ToString()
        }
        Dim received As New Receiver(source)
        source.Open()
        Try
            Using sender As New UdpClient()
                ' An empty datagram is sent first. The first text received must still equal the
                ' second datagram, so the empty one yields no line and receiving goes on after it.
                sender.Send(New Byte() {}, 0, "127.0.0.1", port)
                sender.Send(Encoding.UTF8.GetBytes("syslog line"), "127.0.0.1", port)
                ' The datagram carries no line end; the source is expected to add CRLF to it.
                Assert.Equal("syslog line" & vbCrLf, received.WaitFor(vbCrLf))
            End Using
        Finally
            source.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RLoginClient_ClosesWhenTheHostEndsTheSession()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' The login and password are empty; only the close path is tested.
        Dim source As New RLoginClientSource With {
            .Configuration = New RLoginClientSourceSettings With {.Host = "127.0.0.1", .Port = port, .Login = "", .Password = ""}.ToString()
        }
        Dim closed As New ManualResetEventSlim()
        ' The event is set only on the transition to Closed, not on other state changes.
        AddHandler source.ConnectionChanged, Sub(s, e) If e.NewState = DataSourceConnectionState.Closed Then closed.Set()
        Try
            source.Open()
            ' Accepts the source's connection and closes it at once, ending the session from the
            ' host side.
            listener.AcceptTcpClient().Close()
            ' Waits up to 10 seconds for the Closed notice. IsOpened must already be false without
            ' Close having been called.
            Assert.True(closed.Wait(10000))
            Assert.False(source.IsOpened())
        Finally
            ' Close runs again after the source closed itself, and is expected not to throw.
            source.Close()
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub FileSettings_KeepStoredFileEntriesThroughXml()
        Dim fileSettings As New FileClientSourceSettings With {.SavePositions = True}
        fileSettings.FilesInfoCatalog.Add("/cdr/a.cdr", New ParserFileInfo With {.Filename = "/cdr/a.cdr", .FileSize = 120})
        ' ToString gives the XML that FromXml reads. Because it is read into a fresh settings
        ' object, FileSize can only come from the XML.
        Dim fileBack = New FileClientSourceSettings().FromXml(fileSettings.ToString())
        Assert.Equal(120, fileBack.FilesInfoCatalog("/cdr/a.cdr").FileSize)

        Dim sftpSettings As New SFtpServerSourceSettings()
        ' The same round trip for the SFTP server settings, whose dictionary entries carry Path
        ' and Size.
        sftpSettings.FilesDictionary.Add("/cdr/b.cdr", New SFtpServerFileDescription With {.Path = "/cdr/b.cdr", .Size = 64})
        Dim sftpBack = New SFtpServerSourceSettings().FromXml(sftpSettings.ToString())
        Assert.Equal(64, sftpBack.FilesDictionary("/cdr/b.cdr").Size)
    End Sub

End Class
