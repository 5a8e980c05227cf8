Imports System.IO
Imports System.Resources
Imports QuataRo.Shared.Archive
Imports QuataRo.Shared.Archive.Enums
Imports QuataRo.Tariscope.Maintenance

Public Class ArchiveFileTests

    ''' <summary>
    ''' Expected status texts are read from the maintenance assembly's own Info resources, so the
    ''' checks follow whichever culture the ResourceManager resolves rather than fixed English
    ''' strings.
    ''' </summary>
    Private Shared ReadOnly Info As New ResourceManager("QuataRo.Tariscope.Maintenance.Info", GetType(DataArchive).Assembly)

    <Fact>
    Public Sub ArchiveWritesTheCallAndTrafficFilesIntoOneTar()
        ' Each run works in a fresh GUID-named folder under the temp path, so parallel runs cannot
        ' collide; the Finally block deletes the folder with everything in it.
        Dim work = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
        Try
            Using server As New SqlServerStandIn()
                ' FilterText is a SQL condition on CallDateTime, so only calls dated before 2024
                ' are selected for the archive.
                Dim job As New DataArchive() With {
                    .ConnectionString = server.ConnectionString,
                    .FilterText = "CallDateTime < '20240101'",
                    .Filename = Path.Combine(work, "calls.tar")}
                Dim status As New List(Of String)
                Dim completed As Tuple(Of Boolean, String) = Nothing
                ' Both handlers are attached before Start because the assertions read status and
                ' completed as soon as Start returns, so the test needs every event to have fired
                ' by then.
                AddHandler job.StatusChange, Sub(message) status.Add(message)
                AddHandler job.Complete, Sub(ok, message) completed = Tuple.Create(ok, message)

                Assert.True(job.Start())

                Dim writing = Info.GetString("ArchiveWritingFile")
                ' Assert.Equal compares the list in order: one reading message, then one writing
                ' message per section, each with the section name in parentheses, Calls before
                ' IPv4.
                Assert.Equal({Info.GetString("ArchiveReadingFromDatabase"), writing & " (Calls)", writing & " (IPv4)"}, status)
                ' Done is a format string; on success it is filled with an empty argument, and
                ' Complete passes True with that text.
                Assert.Equal(Tuple.Create(True, String.Format(Info.GetString("Done"), "")), completed)
            End Using
            Dim restored = Path.Combine(work, "out")
            Directory.CreateDirectory(restored)
            ' Reading the file back with the TariscopeArch unpacker shows that the archive job
            ' wrote a format this unpacker accepts.
            Using unpacker = UnpackerFactory.GetUnpacker(ArchiveType.TariscopeArch)
                unpacker.Unpack(Path.Combine(work, "calls.tar"), restored)
            End Using
            ' Names are sorted ordinally, so the uppercase "IPv4Traffic.csv" comes before the
            ' lowercase "calls.csv".
            Assert.Equal({"IPv4Traffic.csv", "calls.csv"}, Directory.GetFiles(restored).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        Finally
            Directory.Delete(work, True)
        End Try
    End Sub

    ''' <summary>
    ''' The stand-in holds no procedures, so the restore stops where it asks the server for the
    ''' parameters of the call procedure, reports why and completes as failed.
    ''' </summary>
    <Fact>
    Public Sub RestoreUnpacksTheCallFileAndAsksForTheCallProcedure()
        Dim work = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim folder = Path.Combine(work, "in")
        Directory.CreateDirectory(folder)
        Try
            ' A header and one data row with ID, PBXID and Dialnumber are enough for the restore
            ' to get past unpacking and reach the call procedure.
            File.WriteAllText(Path.Combine(folder, "calls.csv"), "ID,PBXID,Dialnumber" & vbCrLf & "1,3,0442345678" & vbCrLf)
            Dim archive = Path.Combine(work, "calls.tar")
            ' The input is packed with the plain TAR packer rather than produced by DataArchive,
            ' so the restore is tested on its own.
            Using packer = PackerFactory.GetPacker(ArchiveType.TAR)
                packer.PackFolder(folder, archive)
            End Using
            Using server As New SqlServerStandIn()
                Dim job As New DataRestore() With {.ConnectionString = server.ConnectionString, .Filename = archive}
                Dim status As New List(Of String)
                Dim completed As Tuple(Of Boolean, String) = Nothing
                AddHandler job.StatusChange, Sub(message) status.Add(message)
                AddHandler job.Complete, Sub(ok, message) completed = Tuple.Create(ok, message)

                job.Start()

                ' Exactly three messages are allowed, so the restore must stop at the failing
                ' procedure lookup and not go on to other files.
                Assert.Equal(3, status.Count)
                Assert.Equal(Info.GetString("ArchiveReadingFromDatabase"), status(0))
                Assert.Equal(Info.GetString("ArchiveRestoringDataFromArchive"), status(1))
                Assert.Contains("ab_archive_addcall", status(2))
                ' Complete reports failure with the same text that was sent as the last status
                ' message.
                Assert.Equal(Tuple.Create(False, status(2)), completed)
            End Using
        Finally
            Directory.Delete(work, True)
        End Try
    End Sub

    <Fact>
    Public Sub ArchiveReportsFailureWhenTheDatabaseCannotBeOpened()
        ' A connection string that cannot be parsed makes the open fail before any output file is
        ' created.
        Dim job As New DataArchive() With {
            .ConnectionString = "this is not a connection string",
            .FilterText = "1 = 1",
            .Filename = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tar")}
        ' The value is nullable, so if Complete were never raised it would stay Nothing and the
        ' Assert.False below would fail.
        Dim completed As Boolean? = Nothing
        AddHandler job.Complete, Sub(ok, message) completed = ok

        Assert.False(job.Start())
        Assert.False(completed)
        Assert.NotEmpty(job.ErrorMessage)
        ' No partial archive may be left at the target path after the failure.
        Assert.False(File.Exists(job.Filename))
    End Sub

    <Fact>
    Public Sub ArchiveAndRestoreLeaveNoTemporaryFolder()
        Dim work = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim temp = Path.Combine(work, "temp")
        Directory.CreateDirectory(temp)
        ' TMPDIR is process-wide, so its old value is saved here and put back in the Finally
        ' block, even when an assertion fails.
        Dim oldTemp = Environment.GetEnvironmentVariable("TMPDIR")
        Try
            Using server As New SqlServerStandIn()
                ' On Unix-like systems Path.GetTempPath reads TMPDIR, so any temporary folders the
                ' two jobs create land inside temp, where the test can see them.
                Environment.SetEnvironmentVariable("TMPDIR", temp)
                Dim archive = Path.Combine(work, "calls.tar")
                Assert.True(New DataArchive() With {.ConnectionString = server.ConnectionString, .FilterText = "1 = 1", .Filename = archive}.Start())
                ' The restore's result is ignored because it fails at the call procedure; only
                ' what it leaves behind is checked.
                Call New DataRestore() With {.ConnectionString = server.ConnectionString, .Filename = archive}.Start()
                ' An empty folder means both jobs removed their temporary files, including the
                ' restore that failed.
                Assert.Empty(Directory.GetFileSystemEntries(temp))
            End Using
        Finally
            Environment.SetEnvironmentVariable("TMPDIR", oldTemp)
            Directory.Delete(work, True)
        End Try
    End Sub
End Class
