Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports FluentFTP
Imports QuataRo.Shared.DataSources
Imports QuataRo.Shared.Extensions
Imports Renci.SshNet

''' <summary>
''' The FTP and SFTP server sources receive uploads on loopback; the FTP client source then fetches
''' the uploaded file back from the FTP server source.
''' </summary>
Public Class FileTransferTests

    ''' <summary>
    ''' The same port-0 trick. These tests do not retry, so the port may be taken between Stop and
    ''' the server's Open.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Each test gets a fresh temp folder and deletes it in its Finally.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "ds-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' The handler is attached when Collect is called, so call it before Open or the first chunks
    ''' are lost.
    ''' </summary>
    Private Shared Function Collect(source As StreamDataSource) As BlockingCollection(Of Byte())
        Dim chunks As New BlockingCollection(Of Byte())
        AddHandler source.ReceiveData, Sub(s, e) chunks.Add(e.Data)
        Return chunks
    End Function

    ''' <summary>
    ''' Each SaveConfiguration raise adds one item. The tests take the first item as the sign that a
    ''' scan ended and wrote its state back.
    ''' </summary>
    Private Shared Function ScanEnds(source As StreamDataSource) As BlockingCollection(Of Boolean)
        Dim saved As New BlockingCollection(Of Boolean)
        AddHandler source.SaveConfiguration, Sub(s, e) saved.Add(True)
        Return saved
    End Function

    ''' <summary>
    ''' Works like the other WaitFor, with a fixed 15-second budget shared by all TryTake calls.
    ''' </summary>
    Private Shared Function WaitFor(chunks As BlockingCollection(Of Byte()), expected As String) As String
        Dim text As New StringBuilder
        Dim deadline = DateTime.UtcNow.AddSeconds(15)
        Do While Not text.ToString().Contains(expected)
            Dim chunk As Byte() = Nothing
            Dim left = deadline - DateTime.UtcNow
            If left <= TimeSpan.Zero OrElse Not chunks.TryTake(chunk, left) Then Exit Do
            text.Append(Encoding.UTF8.GetString(chunk))
        Loop
        Return text.ToString()
    End Function

    ' An opened SFTP server source that serves the files of root matching mask.
    Private Shared Function OpenSftpServer(root As String, port As Integer, mask As String) As SFtpServerSourse
        ' Configuration is set as the settings' XML string and Open runs before returning. Callers
        ' get a listening server and must Close it.
        Dim server As New SFtpServerSourse With {
            .Configuration = New SFtpServerSourceSettings With {.PortNumber = port, .FolderName = root, .Login = "pbx", .Password = "secret", .FileMask = mask}.ToString()
        }
        server.Open()
        Return server
    End Function

    ' An SFTP client source that fetches the files matching mask from that server into local.
    Private Shared Function SftpClientOf(port As Integer, mask As String, local As String, decompress As Boolean, deleteFile As Boolean) As SftpClientSource
        ' RemoteFolder "/" is the root the SFTP server source serves. Decompression and deletion
        ' are chosen per test.
        Return New SftpClientSource With {
            .Configuration = New SftpClientSourceSettings With {
                .ServerName = "127.0.0.1", .Port = port, .Login = "pbx", .Password = "secret", .RemoteFolder = "/",
                .FileMask = mask, .FolderName = local, .Decompress7Zip = decompress, .DeleteFile = deleteFile}.ToString()
        }
    End Function

    <Fact>
    Public Sub FtpServer_ReceivesUploads_AndFtpClientFetchesThem()
        Dim root = NewFolder()
        Dim local = NewFolder()
        Dim port = FreePort()
        Dim server As New FtpServerSource With {
            .Configuration = New FtpServerSourceSettings With {.PortNumber = port, .FolderName = root, .Login = "pbx", .Password = "secret"}.ToString()
        }
        ' Collect runs before Open so the upload made right after is caught.
        Dim serverData = Collect(server)
        server.Open()
        Dim client As New FtpClientSource With {
            .Configuration = New FtpClientSourceSettings With {
                .ServerName = "127.0.0.1", .Port = port, .Login = "pbx", .Password = "secret", .Passive = True,
                .RemoteFolder = "/", .FileMask = "*.cdr", .FolderName = local}.ToString()
        }
        Dim clientData = Collect(client)
        Try
            ' Connecting with a wrong password must fail. ThrowsAny accepts whatever exception
            ' type FluentFTP raises.
            Using ftp As New FtpClient("127.0.0.1", "pbx", "wrong", port)
                Assert.ThrowsAny(Of Exception)(Sub() ftp.Connect())
            End Using
            Using ftp As New FtpClient("127.0.0.1", "pbx", "secret", port)
                ftp.Connect()
                ' The server source is expected both to raise these bytes through ReceiveData and
                ' to store them under root.
                ftp.UploadBytes(Encoding.UTF8.GetBytes("100;200;35" & vbCrLf), "/calls.cdr")
            End Using
            Assert.Equal("100;200;35" & vbCrLf, WaitFor(serverData, vbCrLf))
            Assert.Equal("100;200;35" & vbCrLf, File.ReadAllText(Path.Combine(root, "calls.cdr")))

            ' An older and longer copy of the file is stored already; the fetched file replaces it whole.
            File.WriteAllText(Path.Combine(local, "calls.cdr"), "100;200;35" & vbCrLf & "101;201;60" & vbCrLf)
            ' SaveConfiguration is hooked before Open, or the end of the scan could be missed.
            Dim saved = ScanEnds(client)
            client.Open()
            Assert.Equal("100;200;35" & vbCrLf, WaitFor(clientData, vbCrLf))
            ' TryTake waits up to 15 seconds for the first raise. Passing Nothing discards the
            ' item.
            Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
            ' Only the fetched line remains. The download overwrote the longer local copy instead
            ' of appending to it or keeping it.
            Assert.Equal("100;200;35" & vbCrLf, File.ReadAllText(Path.Combine(local, "calls.cdr")))
        Finally
            client.Close()
            server.Close()
            Directory.Delete(root, True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub FtpClient_KeepsAnArchiveThatCannotBeUnpacked()
        Dim root = NewFolder()
        Dim local = NewFolder()
        Dim port = FreePort()
        ' Plain text under a .zip name, so unpacking must fail.
        File.WriteAllText(Path.Combine(root, "calls.zip"), "100;200;35" & vbCrLf)
        Dim server As New FtpServerSource With {
            .Configuration = New FtpServerSourceSettings With {.PortNumber = port, .FolderName = root, .Login = "pbx", .Password = "secret"}.ToString()
        }
        server.Open()
        ' Decompression and deletion are both on. The test shows that a failed unpack keeps
        ' deletion from happening.
        Dim client As New FtpClientSource With {
            .Configuration = New FtpClientSourceSettings With {
                .ServerName = "127.0.0.1", .Port = port, .Login = "pbx", .Password = "secret", .Passive = True, .RemoteFolder = "/",
                .FileMask = "*.zip", .FolderName = local, .Decompress7Zip = True, .DeleteFile = True}.ToString()
        }
        Dim saved = ScanEnds(client)
        Try
            client.Open()
            Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
            ' Not a zip archive: the file stays on the server and the next scan tries it again.
            Assert.True(File.Exists(Path.Combine(root, "calls.zip")))
            ' LastDate is read back from the Configuration the source rewrote. It is expected to
            ' keep its starting value, so the failed file is not marked as done.
            Assert.Equal(New Date(1900, 1, 1), New FtpClientSourceSettings().FromXml(client.Configuration).LastDate)
        Finally
            client.Close()
            server.Close()
            Directory.Delete(root, True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub SftpClient_FetchesFilesOverAnOlderLocalCopy()
        Dim root = NewFolder()
        Dim local = NewFolder()
        Dim port = FreePort()
        ' The server copy differs from the older, longer local copy of the same name.
        File.WriteAllText(Path.Combine(root, "calls.cdr"), "102;202;15" & vbCrLf)
        File.WriteAllText(Path.Combine(local, "calls.cdr"), "100;200;35" & vbCrLf & "101;201;60" & vbCrLf)
        Dim server = OpenSftpServer(root, port, "*.cdr")
        ' No decompression and no deletion, so only the fetch and overwrite are tested.
        Dim client = SftpClientOf(port, "*.cdr", local, False, False)
        Dim data = Collect(client)
        Dim saved = ScanEnds(client)
        Try
            client.Open()
            Assert.Equal("102;202;15" & vbCrLf, WaitFor(data, vbCrLf))
            Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
            ' Only the new line remains, as in the FTP test.
            Assert.Equal("102;202;15" & vbCrLf, File.ReadAllText(Path.Combine(local, "calls.cdr")))
        Finally
            client.Close()
            server.Close()
            Directory.Delete(root, True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub SftpClient_KeepsAnArchiveThatCannotBeUnpacked()
        Dim root = NewFolder()
        Dim local = NewFolder()
        Dim port = FreePort()
        File.WriteAllText(Path.Combine(root, "calls.zip"), "102;202;15" & vbCrLf)
        Dim server = OpenSftpServer(root, port, "*.zip")
        ' Decompression and deletion are on, as in the FTP archive test.
        Dim client = SftpClientOf(port, "*.zip", local, True, True)
        Dim saved = ScanEnds(client)
        Try
            client.Open()
            Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
            ' Not a zip archive: the file stays on the server and the next scan tries it again.
            Assert.True(File.Exists(Path.Combine(root, "calls.zip")))
            ' Same LastDate check as the FTP archive test, read through the SFTP client settings.
            Assert.Equal(New Date(1900, 1, 1), New SftpClientSourceSettings().FromXml(client.Configuration).LastDate)
        Finally
            client.Close()
            server.Close()
            Directory.Delete(root, True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub SftpClient_UnpacksArchivesAndDropsTheirTempCopies()
        Dim root = NewFolder()
        Dim local = NewFolder()
        Dim port = FreePort()
        ' A real zip with one calls.cdr entry. The Guid makes the archive's bytes unique to this
        ' run, so the temp-file search below cannot match another run's copy.
        Using archive = Compression.ZipFile.Open(Path.Combine(root, "calls.zip"), Compression.ZipArchiveMode.Create)
            Using writer As New StreamWriter(archive.CreateEntry("calls.cdr").Open())
                writer.Write("102;202;15;" & Guid.NewGuid().ToString() & vbCrLf)
            End Using
        End Using
        ' The archive bytes are kept to compare against *.tmp files after the scan; the length
        ' check skips most files before any content is read.
        Dim bytes = File.ReadAllBytes(Path.Combine(root, "calls.zip"))
        Dim server = OpenSftpServer(root, port, "*.zip")
        ' Decompression is on and deletion off, so only unpacking and temp cleanup are tested.
        Dim client = SftpClientOf(port, "*.zip", local, True, False)
        Dim data = Collect(client)
        Dim saved = ScanEnds(client)
        Try
            client.Open()
            ' StartsWith, because the line ends with the run's Guid.
            Assert.StartsWith("102;202;15;", WaitFor(data, vbCrLf))
            Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
            ' The archive is written to a temp file to be unpacked; that copy is gone after the scan.
            Assert.DoesNotContain(Directory.GetFiles(Path.GetTempPath(), "*.tmp"),
                                  Function(f) New FileInfo(f).Length = bytes.Length AndAlso File.ReadAllBytes(f).SequenceEqual(bytes))
        Finally
            client.Close()
            server.Close()
            Directory.Delete(root, True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub SftpServer_DeliversUploadedFiles()
        Dim root = NewFolder()
        Dim port = FreePort()
        ' Built here rather than through OpenSftpServer, so Collect can attach before Open.
        Dim server As New SFtpServerSourse With {
            .Configuration = New SFtpServerSourceSettings With {.PortNumber = port, .FolderName = root, .Login = "pbx", .Password = "secret", .FileMask = "*.cdr"}.ToString()
        }
        Dim data = Collect(server)
        server.Open()
        Try
            ' SSH.NET uploads as an outside peer with the configured credentials.
            Using sftp As New SftpClient("127.0.0.1", port, "pbx", "secret")
                sftp.Connect()
                Using ms As New MemoryStream(Encoding.UTF8.GetBytes("101;201;60" & vbCrLf))
                    sftp.UploadFile(ms, "/calls.cdr")
                End Using
                ' The listing confirms the upload landed before delivery is awaited.
                Assert.Contains("calls.cdr", sftp.ListDirectory("/").Select(Function(x) x.Name))
            End Using
            ' EndsWith lets other chunks come before the uploaded line.
            Assert.EndsWith("101;201;60" & vbCrLf, WaitFor(data, vbCrLf))
            ' Disposed while the next change waits to be read, two seconds after it: that read must not run.
            File.AppendAllText(Path.Combine(root, "calls.cdr"), "102;202;15" & vbCrLf)
            ' The 500 ms sleep puts Dispose inside the pending read's wait, and 3000 ms outlasts
            ' it. Nothing is asserted afterwards, so the test fails only if that late read throws.
            Threading.Thread.Sleep(500)
            server.Dispose()
            Threading.Thread.Sleep(3000)
        Finally
            ' Close after Dispose is expected not to throw.
            server.Close()
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub SftpServer_GoesOnAfterAnUploadIsDeletedAtOnce()
        Dim root = NewFolder()
        Dim port = FreePort()
        Dim server As New SFtpServerSourse With {
            .Configuration = New SFtpServerSourceSettings With {.PortNumber = port, .FolderName = root, .Login = "pbx", .Password = "secret", .FileMask = "*.cdr"}.ToString()
        }
        Dim data = Collect(server)
        server.Open()
        Try
            Using sftp As New SftpClient("127.0.0.1", port, "pbx", "secret")
                sftp.Connect()
                Using ms As New MemoryStream(Encoding.UTF8.GetBytes("101;201;60" & vbCrLf))
                    sftp.UploadFile(ms, "/calls.cdr")
                End Using
                ' Deleted before the server reads the change, two seconds after it.
                sftp.DeleteFile("/calls.cdr")
                ' The 3 seconds outlast the wait, so the server handles the vanished file before
                ' the second upload.
                Threading.Thread.Sleep(3000)
                Using ms As New MemoryStream(Encoding.UTF8.GetBytes("102;202;15" & vbCrLf))
                    sftp.UploadFile(ms, "/more.cdr")
                End Using
            End Using
            ' Contains only requires the second upload's line, showing the server still delivers
            ' after the failed read.
            Assert.Contains("102;202;15", WaitFor(data, "102;202;15"))
        Finally
            server.Close()
            Directory.Delete(root, True)
        End Try
    End Sub
End Class
