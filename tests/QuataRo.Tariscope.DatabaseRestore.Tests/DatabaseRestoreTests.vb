Imports System.IO
Imports System.Reflection
Imports QuataRo.Tariscope.DatabaseRestore

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DatabaseRestoreTests

    Private Shared Sub Click(frm As frmChooseBackupFiles, handler As String)
        ' Invokes a private click handler by reflection, with no sender and empty event args, as a
        ' button press would.
        GetType(frmChooseBackupFiles).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {Nothing, EventArgs.Empty})
    End Sub

    Private Shared Function Items(frm As frmChooseBackupFiles) As String()
        ' Returns the list's entries as text, in the form "file:position".
        Return frm.lstBackupFiles.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
    End Function

    <Fact>
    Public Sub BackupList_AddsOnceWithPosition_MovesAndRemoves()
        Using server As New SqlServerStandIn(), frm As New frmChooseBackupFiles()
            Using cn As New SqlConnection(server.ConnectionString)
                cn.Open()
                ' AddBackupItem is private and takes the open connection and a file path.
                Dim add = GetType(frmChooseBackupFiles).GetMethod("AddBackupItem", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' The stand-in lists no backup sets, so the position stays 1; a repeat is kept once.
                For Each f In {"a.bak", "b.bak", "a.bak", "c.bak"}
                    add.Invoke(frm, {cn, f})
                Next
            End Using
            Assert.Equal({"a.bak:1", "b.bak:1", "c.bak:1"}, Items(frm))

            frm.lstBackupFiles.ClearSelected()
            ' Selecting c.bak at index 2 and moving it up swaps it with b.bak, and the selection
            ' follows it to index 1.
            frm.lstBackupFiles.SelectedIndex = 2
            Click(frm, "cmdMoveUp_Click")
            Assert.Equal({"a.bak:1", "c.bak:1", "b.bak:1"}, Items(frm))
            Assert.Equal(1, frm.lstBackupFiles.SelectedIndex)

            frm.lstBackupFiles.ClearSelected()
            frm.lstBackupFiles.SelectedIndex = 0
            ' Moving the first entry down swaps c.bak with a.bak.
            Click(frm, "cmdMoveDown_Click")
            Assert.Equal({"c.bak:1", "a.bak:1", "b.bak:1"}, Items(frm))

            frm.lstBackupFiles.ClearSelected()
            frm.lstBackupFiles.SetSelected(0, True)
            ' Removing the selected first entry must leave OK enabled and Remove disabled.
            Click(frm, "cmdRemove_Click")
            Assert.Equal({"a.bak:1", "b.bak:1"}, Items(frm))
            Assert.True(frm.cmdOK.Enabled)
            Assert.False(frm.cmdRemove.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the RESTORE statement of the file at CurrentIndex; the closed connection stops it
    ''' before it is sent.
    ''' </summary>
    Private Shared Function RestoreStatement(items As String(), index As Integer, forcePath As String) As String
        Using frm As New frmChooseBackupFiles()
            ' The connection is never opened, so DoRestore fails with InvalidOperationException
            ' only after it has set CommandText, which is read afterwards.
            Dim cmd As New SqlCommand("", New SqlConnection())
            ' The "]" in the database name checks that the identifier is escaped as "]]".
            Dim state As New frmChooseBackupFiles.RestoreStateClass(cmd, frm) With {
                .DataPartitionName = "Tariscope", .LogPartitionName = "Tariscope_log", .DatabaseName = "Tari]scope",
                .ForcePath = forcePath, .CurrentIndex = index}
            ' Each item is "path:file number", and CurrentIndex chooses which one the statement is
            ' built for.
            state.BackupItems.AddRange(items)
            Assert.Throws(Of InvalidOperationException)(Sub() state.DoRestore())
            Return cmd.CommandText
        End Using
    End Function

    <Fact>
    Public Sub RestoreStatements_ApplyEveryFileButTheLastWithNoRecovery()
        ' The third path holds an apostrophe, which the literal must double.
        Dim files = {"C:\bk\full.bak:1", "C:\bk\diff.bak:2", "C:\bk\o'log.bak:3"}
        ' FILE takes the number after the colon; every file but the last gets NORECOVERY so that
        ' later files can still be applied, and the last one, index 2, has none.
        Assert.Equal("RESTORE DATABASE [Tari]]scope] FROM  DISK = N'C:\bk\full.bak' WITH  FILE = 1,   NORECOVERY,  STATS = 10",
                     RestoreStatement(files, 0, ""))
        Assert.Equal("RESTORE DATABASE [Tari]]scope] FROM  DISK = N'C:\bk\diff.bak' WITH  FILE = 2,   NORECOVERY,  STATS = 10",
                     RestoreStatement(files, 1, ""))
        Assert.Equal("RESTORE DATABASE [Tari]]scope] FROM  DISK = N'C:\bk\o''log.bak' WITH  FILE = 3,     STATS = 10",
                     RestoreStatement(files, 2, ""))
    End Sub

    <Fact>
    Public Sub RestoreStatement_MovesTheFilesIntoTheChosenFolder()
        ' The folder name holds an apostrophe to check quoting in the MOVE paths.
        Dim folder = Path.Combine(Path.GetTempPath(), "d'b")
        Dim sql = RestoreStatement({"C:\bk\full.bak:1"}, 0, folder)
        Dim q = Function(s As String) s.Replace("'", "''")
        ' Each logical partition is moved to a file named after the database, .mdf for data and
        ' _log.ldf for the log; the "]" stays unescaped inside the quoted path.
        Assert.Contains($" MOVE N'Tariscope' TO N'{q(Path.Combine(folder, "Tari]scope.mdf"))}',  MOVE N'Tariscope_log' TO N'{q(Path.Combine(folder, "Tari]scope_log.ldf"))}',", sql)
        ' A single item is also the last one, so no NORECOVERY is added.
        Assert.DoesNotContain("NORECOVERY", sql)
    End Sub

    <Fact>
    Public Sub RestoreThatFailsWithNoServerError_ShowsTheErrorAndEndsProcessing()
        Using frm As New frmChooseBackupFiles(), closer As New Timer With {.Interval = 300}
            ' Reading Handle creates the form's window before the completion handler runs.
            Dim handle = frm.Handle
            Dim state As New frmChooseBackupFiles.RestoreStateClass(New SqlCommand("", New SqlConnection()), frm)
            state.BackupItems.Add("C:\bk\full.bak:1")
            frm.SetProcessingMode(True)
            ' Closes the error message once it is shown.
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot frm).ToList().ForEach(Sub(f) f.Close())
            ' A modal message box runs its own message loop, so the timer still ticks and closes
            ' it, letting the reflected call return.
            closer.Start()
            ' A result that the command did not begin: EndExecuteReader fails with no server error.
            GetType(frmChooseBackupFiles.RestoreStateClass).GetMethod("OnExecuteComplete", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(state, {Threading.Tasks.Task.CompletedTask})
            ' pnlProcessControl enabled again shows the failure ended processing mode instead of
            ' leaving the form disabled.
            Assert.True(frm.pnlProcessControl.Enabled)
        End Using
    End Sub
End Class
