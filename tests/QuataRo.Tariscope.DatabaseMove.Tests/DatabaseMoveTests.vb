Imports System.IO
Imports QuataRo.Tariscope.DatabaseMove

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit makes a new instance for each test, so the source and target folders are new every time
''' and Dispose removes them.
''' </summary>
Public Class DatabaseMoveTests
    Implements IDisposable

    Private ReadOnly source As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "old")).FullName
    ''' <summary>
    ''' The target sits beside source under the same GUID folder, and its name holds an apostrophe
    ''' to check quoting in the SQL literal.
    ''' </summary>
    Private ReadOnly target As String = Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(source), "new'dir")).FullName

    Private Function NewFile(name As String) As String
        Dim f = Path.Combine(source, name)
        ' Each file holds its own name as text, so the copy at the target can be checked for
        ' content.
        File.WriteAllText(f, name)
        Return f
    End Function

    Private Function Mover(frm As frmMoveDatabase) As frmMoveDatabase.MoveDatabaseClass
        ' The database name holds "]" to check that it is escaped as "]]" in the bracketed
        ' identifier; the command is never connected.
        Return New frmMoveDatabase.MoveDatabaseClass(New SqlCommand(), frm) With {.DatabaseName = "Sa]les", .DirectoryName = target}
    End Function

    <Fact>
    Public Sub MoveFiles_MovesEveryFileAndAttachesThemFromTheNewFolder()
        Dim files As New List(Of String) From {NewFile("Sales.mdf"), NewFile("Sales_log.ldf")}
        Using frm As New frmMoveDatabase()
            Dim sql = Mover(frm).MoveFiles(files)
            ' The expected paths double every apostrophe, as inside an N'...' literal.
            Dim q = Function(n As String) Path.Combine(target, n).Replace("'", "''")
            Assert.Equal($"CREATE DATABASE [Sa]]les] ON ( FILENAME = N'{q("Sales.mdf")}'),( FILENAME = N'{q("Sales_log.ldf")}') FOR ATTACH", sql)
        End Using
        ' An empty source shows the files were moved, not copied.
        Assert.Empty(Directory.GetFiles(source))
        Assert.Equal("Sales.mdf", File.ReadAllText(Path.Combine(target, "Sales.mdf")))
        Assert.True(File.Exists(Path.Combine(target, "Sales_log.ldf")))
    End Sub

    <Fact>
    Public Sub MoveFiles_StopsAtAFileAlreadyInTheNewFolder()
        Dim files As New List(Of String) From {NewFile("Sales.mdf")}
        ' A different file already at the target must stop the move.
        File.WriteAllText(Path.Combine(target, "Sales.mdf"), "other")
        Using frm As New frmMoveDatabase()
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() Mover(frm).MoveFiles(files))
            ' The message ends with a colon and the clashing target path.
            Assert.EndsWith(":" & Path.Combine(target, "Sales.mdf"), ex.Message)
        End Using
        ' The source file is left in place.
        Assert.True(File.Exists(files(0)))
    End Sub

    ''' <summary>
    ''' A detach that fails with an error other than the single-user one is shown, and no file is
    ''' moved or attached.
    ''' </summary>
    <Fact>
    Public Sub DetachThatFails_StopsBeforeTheFilesAreAttached()
        Dim statuses As New List(Of String)
        Dim server As New SqlServerStandIn()
        Dim stopped = False
        ' The timer ticks only while messages are pumped, which the wait loop below does.
        Using cn As New SqlConnection(server.ConnectionString), frm As New frmMoveDatabase(), closer As New Timer With {.Interval = 300}
            cn.Open()
            ' Reading Handle creates the form's window before the restore starts posting its
            ' progress to it.
            Dim handle = frm.Handle
            AddHandler frm.lblProgress.TextChanged, Sub()
                                                        statuses.Add(frm.lblProgress.Text)
                                                        ' The server goes away once the files are listed, so the detach fails.
                                                        If frm.lblProgress.Text = QuataRo.Tariscope.DatabaseMove.My.Resources.SQLRestore.DetachingDatabase Then
                                                            server.Dispose()
                                                            stopped = True
                                                        End If
                                                    End Sub
            ' Closes the error message once it is shown.
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot frm).ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            ' Processing mode disables pnlProcessControl; the loop below waits until it is enabled
            ' again, which marks the end of the run.
            frm.SetProcessingMode(True)
            Dim mover As New frmMoveDatabase.MoveDatabaseClass(New SqlCommand("", cn), frm) With {.DatabaseName = "Sales", .DirectoryName = target}
            mover.DoRestore()
            ' A 30-second limit keeps the test from hanging if processing never ends.
            Dim until = Date.Now.AddSeconds(30)
            Do Until frm.pnlProcessControl.Enabled OrElse Date.Now > until
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            Assert.True(frm.pnlProcessControl.Enabled)
        End Using
        ' The server is disposed here only if the status handler did not already do it.
        If Not stopped Then server.Dispose()
        Assert.Contains(QuataRo.Tariscope.DatabaseMove.My.Resources.SQLRestore.DetachingDatabase, statuses)
        ' The attach status never appears, so the run stopped after the failed detach.
        Assert.DoesNotContain(String.Format(QuataRo.Tariscope.DatabaseMove.My.Resources.SQLRestore.AttachingDatabase, "Sales"), statuses)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting the GUID folder removes both source and target with everything left in them.
        Directory.Delete(Path.GetDirectoryName(source), True)
    End Sub
End Class
