Imports System.IO
Imports QuataRo.Tariscope.DatabaseMove

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DatabaseMoveTests
    Implements IDisposable

    Private ReadOnly source As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "old")).FullName
    Private ReadOnly target As String = Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(source), "new'dir")).FullName

    Private Function NewFile(name As String) As String
        Dim f = Path.Combine(source, name)
        File.WriteAllText(f, name)
        Return f
    End Function

    Private Function Mover(frm As frmMoveDatabase) As frmMoveDatabase.MoveDatabaseClass
        Return New frmMoveDatabase.MoveDatabaseClass(New SqlCommand(), frm) With {.DatabaseName = "Sa]les", .DirectoryName = target}
    End Function

    <Fact>
    Public Sub MoveFiles_MovesEveryFileAndAttachesThemFromTheNewFolder()
        Dim files As New List(Of String) From {NewFile("Sales.mdf"), NewFile("Sales_log.ldf")}
        Using frm As New frmMoveDatabase()
            Dim sql = Mover(frm).MoveFiles(files)
            Dim q = Function(n As String) Path.Combine(target, n).Replace("'", "''")
            Assert.Equal($"CREATE DATABASE [Sa]]les] ON ( FILENAME = N'{q("Sales.mdf")}'),( FILENAME = N'{q("Sales_log.ldf")}') FOR ATTACH", sql)
        End Using
        Assert.Empty(Directory.GetFiles(source))
        Assert.Equal("Sales.mdf", File.ReadAllText(Path.Combine(target, "Sales.mdf")))
        Assert.True(File.Exists(Path.Combine(target, "Sales_log.ldf")))
    End Sub

    <Fact>
    Public Sub MoveFiles_StopsAtAFileAlreadyInTheNewFolder()
        Dim files As New List(Of String) From {NewFile("Sales.mdf")}
        File.WriteAllText(Path.Combine(target, "Sales.mdf"), "other")
        Using frm As New frmMoveDatabase()
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() Mover(frm).MoveFiles(files))
            Assert.EndsWith(":" & Path.Combine(target, "Sales.mdf"), ex.Message)
        End Using
        Assert.True(File.Exists(files(0)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.GetDirectoryName(source), True)
    End Sub
End Class
