Imports QuataRo.Tariscope.Common

Public Class ViewFilterFilesTests

    <Fact>
    Public Sub FilterIsSavedReadRenamedAndDeleted()
        Dim mgr As New TariscopeFilterManager("Calls", "en-US")
        ' A fresh GUID makes the filter name unique, so the test cannot meet a filter left by
        ' another run.
        Dim name = "test-" & Guid.NewGuid().ToString("N")
        Dim newName = name & "-b"
        Try
            ' The name is set on both the FilterInfo and the ViewFilter it carries, and the stored
            ' text is "CallType = 5".
            mgr.Save(New FilterInfo() With {.Name = name, .Filter = New ViewFilter() With {.Name = name, .Filter = "CallType = 5"}})
            Assert.True(mgr.Exists(name))
            Assert.Contains(mgr.Enumerate(), Function(f) f.Name = name)
            ' Read needs only the Name of the FilterInfo to find the stored filter.
            Assert.Equal("CallType = 5", mgr.Read(New FilterInfo() With {.Name = name}).Filter.Filter)

            ' After Rename the old name must be gone, and the filter text must come back under the
            ' new name.
            mgr.Rename(name, newName)
            Assert.False(mgr.Exists(name))
            Assert.Equal("CallType = 5", mgr.Read(New FilterInfo() With {.Name = newName}).Filter.Filter)
        Finally
            ' Both names are deleted because the test can fail before or after the rename, so at
            ' least one of the two does not exist when these run.
            mgr.Delete(name)
            mgr.Delete(newName)
        End Try
        Assert.False(mgr.Exists(newName))
    End Sub

    <Fact>
    Public Sub ViewIsSavedReadAndRenamedInItsFolder()
        Dim folder As New FolderInfo() With {.Name = "test-" & Guid.NewGuid().ToString("N"), .Path = ""}
        Dim folderManager = TariscopeViews.Instance(folder, "en-US")
        folderManager.Save()
        Try
            ' The view's Path is the folder name, so the view is stored inside the new folder.
            Dim view As New ViewInfo() With {.Name = "Daily", .Path = folder.Name, .View = New FilterGridView() With {.Name = "Daily"}}
            TariscopeViews.Instance(view, "en-US").Save()
            ' Enumerate("") lists the root, which holds folders as FolderInfo entries.
            Assert.Contains(TariscopeViews.Enumerate(""), Function(f) TypeOf f Is FolderInfo AndAlso f.Name = folder.Name)

            Dim manager = TariscopeViews.Instance(New ViewInfo() With {.Name = "Daily", .Path = folder.Name}, "en-US")
            Assert.Equal("Daily", manager.Read().Name)
            manager.Rename("Weekly")
            Dim renamed = TariscopeViews.Instance(New ViewInfo() With {.Name = "Weekly", .Path = folder.Name}, "en-US")
            Assert.True(renamed.Exist())
            Assert.Equal("Weekly", renamed.Read().Name)
        Finally
            folderManager.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub ViewIsKeptWhenItCannotBeMovedAndLeavesItsFolderWhenMoved()
        Dim folder As New FolderInfo() With {.Name = "test-" & Guid.NewGuid().ToString("N"), .Path = ""}
        Dim folderManager = TariscopeViews.Instance(folder, "en-US")
        folderManager.Save()
        Try
            TariscopeViews.Instance(New FolderInfo() With {.Name = "Sub", .Path = folder.Name}, "en-US").Save()
            TariscopeViews.Instance(New ViewInfo() With {.Name = "Daily", .Path = folder.Name, .View = New FilterGridView() With {.Name = "Daily"}}, "en-US").Save()
            ' Builds a manager for the view "Daily" under a given path, so the same view can be
            ' looked up in each folder.
            Dim daily = Function(p As String) TariscopeViews.Instance(New ViewInfo() With {.Name = "Daily", .Path = p}, "en-US")

            ' Moving into a folder that was never created throws and must leave the view where it
            ' was.
            Assert.ThrowsAny(Of Exception)(Sub() daily(folder.Name).Move(IO.Path.Combine(folder.Name, "Missing")))
            Assert.True(daily(folder.Name).Exist())

            ' After a real move the view exists only under Sub.
            daily(folder.Name).Move(IO.Path.Combine(folder.Name, "Sub"))
            Assert.False(daily(folder.Name).Exist())
            Assert.Equal("Daily", daily(IO.Path.Combine(folder.Name, "Sub")).Read().Name)
        Finally
            folderManager.Delete()
        End Try
    End Sub

End Class
