' Maps view and folder descriptors to managers rooted in the right folder and lists the views and
' folders stored on disk. User views and folders live under Views in the local Tariscope folder,
' while standard views live under StandardViews in the common folder, split by culture name. Every
' entry point recomputes these paths, creates the folders if absent and stores them in shared
' fields, so the latest call decides the roots that GetDirectoryFullPath and EnumerateStandard
' use.
Imports System.IO
Imports QuataRo.Shared.Components

Public Class TariscopeViews
    Private Shared _saveViewPath As String
    Private Const SaveViewFolderName As String = "Views"
    Private Shared _saveStandardViewPath As String
    Private Const SaveStandardViewFolderName As String = "StandardViews"

    Private Shared Function GetDirectoryFullPath(relationPath As String) As String
        Return Path.Combine(_saveViewPath, relationPath)
    End Function
    ''' <summary>
    ''' Uses the current UI culture, so a culture name of "de-DE" selects StandardViews\de-DE.
    ''' Standard views get the culture folder; plain views and folders get the Views root.
    ''' </summary>
    Public Shared Function Instance(file As FileInfoBase) As ITariscopeViewManager
        Dim culture As String = Threading.Thread.CurrentThread.CurrentUICulture.Name
        _saveViewPath = Path.Combine(TariscopeCommonPath.GetTariscopeLocalFolder(), SaveViewFolderName)
        If Not Directory.Exists(_saveViewPath) Then Directory.CreateDirectory(_saveViewPath)
        _saveStandardViewPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), SaveStandardViewFolderName, culture)
        If Not Directory.Exists(_saveStandardViewPath) Then Directory.CreateDirectory(_saveStandardViewPath)
        If TypeOf file Is StandardViewInfo Then
            Return New TariscopeViewManager(_saveStandardViewPath, file)
        ElseIf TypeOf file Is ViewInfo Then
            Return New TariscopeViewManager(_saveViewPath, file)
        ElseIf TypeOf file Is FolderInfo Then
            Return New TariscopeFolderManager(_saveViewPath, file)
        End If
        ' Any other FileInfoBase type gives Nothing.
        Return Nothing
    End Function
    ''' <summary>
    ''' Same as the overload above, but the caller supplies the culture folder name instead of the
    ''' thread's UI culture.
    ''' </summary>
    Public Shared Function Instance(file As FileInfoBase, cultur As String) As ITariscopeViewManager
        _saveViewPath = Path.Combine(TariscopeCommonPath.GetTariscopeLocalFolder(), SaveViewFolderName)
        If Not Directory.Exists(_saveViewPath) Then Directory.CreateDirectory(_saveViewPath)
        _saveStandardViewPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), SaveStandardViewFolderName, cultur)
        If Not Directory.Exists(_saveStandardViewPath) Then Directory.CreateDirectory(_saveStandardViewPath)
        If TypeOf file Is StandardViewInfo Then
            Return New TariscopeViewManager(_saveStandardViewPath, file)
        ElseIf TypeOf file Is ViewInfo Then
            Return New TariscopeViewManager(_saveViewPath, file)
        ElseIf TypeOf file Is FolderInfo Then
            Return New TariscopeFolderManager(_saveViewPath, file)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Being an iterator, nothing runs until enumeration starts, so folder creation and any
    ''' exception happen then; errors are logged and rethrown. Subfolders are yielded before files.
    ''' </summary>
    Public Shared Iterator Function Enumerate(relationPath As String) As IEnumerable(Of FileInfoBase)
        Try
            _saveViewPath = Path.Combine(TariscopeCommonPath.GetTariscopeLocalFolder(), SaveViewFolderName)
            If Not Directory.Exists(_saveViewPath) Then Directory.CreateDirectory(_saveViewPath)
            Dim folders As String() = Directory.GetDirectories(GetDirectoryFullPath(relationPath))
            For Each folder In folders
                ' Path is empty for items directly under Views; for "Views\Sales\Q1" the parent
                ' "Views\Sales" differs from the root, so Path is RelativePath.GetRelativePath of
                ' the root and that parent.
                Yield New FolderInfo() With {.Name = Path.GetFileName(folder), .Path = If(_saveViewPath = Path.GetDirectoryName(folder), String.Empty, RelativePath.GetRelativePath(_saveViewPath, Path.GetDirectoryName(folder)))}
            Next
            Dim views As String() = Directory.GetFiles(GetDirectoryFullPath(relationPath))
            For Each view In views
                Yield New ViewInfo With {.Name = Path.GetFileNameWithoutExtension(view), .Path = If(_saveViewPath = Path.GetDirectoryName(view), String.Empty, RelativePath.GetRelativePath(_saveViewPath, Path.GetDirectoryName(view)))}
            Next

        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Function
    Public Shared Iterator Function EnumerateStandard() As IEnumerable(Of FileInfoBase)
        Try
            _saveViewPath = Path.Combine(TariscopeCommonPath.GetTariscopeLocalFolder(), SaveViewFolderName)
            If Not Directory.Exists(_saveViewPath) Then Directory.CreateDirectory(_saveViewPath)
            ' Needs _saveStandardViewPath set by an earlier Instance call; when that path is
            ' rooted, Path.Combine ignores _saveViewPath and returns it unchanged. Standard views
            ' are flat, so Path is always empty.
            Dim views As String() = Directory.GetFiles(GetDirectoryFullPath(_saveStandardViewPath))
            For Each view In views
                Yield New StandardViewInfo With {.Name = Path.GetFileNameWithoutExtension(view), .Path = String.Empty}
            Next

        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Function
End Class
