' Treats a view folder as a directory under a root save path, located by the wrapped
' FileInfoBase's relative Path and Name. One manager wraps one info object. Move and Rename change
' its Path or Name and move the directory with all its contents, Delete removes the directory
' recursively, and Save creates it.
Imports System.IO
Imports QuataRo.Shared
Public Class TariscopeFolderManager
    Implements ITariscopeViewManager
    Private _saveViewPath As String
    Private _fileInfo As FileInfoBase

    Public Sub New(saveViewPath As String, fileInfo As FileInfoBase)
        _fileInfo = fileInfo
        _saveViewPath = saveViewPath
        If Not Directory.Exists(_saveViewPath) Then
            Directory.CreateDirectory(_saveViewPath)
        End If
    End Sub

    Private Function GetDirectoryFullPath(relationPath As String, name As String) As String
        ' For example, root Views with Path A\B and Name C gives Views\A\B\C, and an empty Path
        ' places the folder directly under the root.
        Return Path.Combine(_saveViewPath, Path.Combine(relationPath, name))
    End Function

    Public Overridable Sub Delete() Implements ITariscopeViewManager.Delete
        Directory.Delete(GetDirectoryFullPath(_fileInfo.Path, _fileInfo.Name), True)
    End Sub
    Public Overridable Sub Move(newPath As String) Implements ITariscopeViewManager.Move
        Dim oldPath As String = GetDirectoryFullPath(_fileInfo.Path, _fileInfo.Name)
        Dim newPathTarget As String = GetDirectoryFullPath(newPath, _fileInfo.Name)
        _fileInfo.Path = newPath
        ' Directory.Move throws if the target already exists or lies inside the source folder.
        Directory.Move(oldPath, newPathTarget)
    End Sub
    Public Sub Rename(newName As String) Implements ITariscopeViewManager.Rename
        Dim oldPath As String = GetDirectoryFullPath(_fileInfo.Path, _fileInfo.Name)
        Dim newPathTarget As String = GetDirectoryFullPath(_fileInfo.Path, newName)
        _fileInfo.Name = newName
        Directory.Move(oldPath, newPathTarget)
    End Sub

    Public Overridable Sub Save() Implements ITariscopeViewManager.Save
        ' CreateDirectory also creates any missing parent folders and succeeds when the folder
        ' already exists.
        Directory.CreateDirectory(GetDirectoryFullPath(_fileInfo.Path, _fileInfo.Name))
    End Sub
    Public Overridable Function Exist() As Boolean Implements ITariscopeViewManager.Exist
        Return Directory.Exists(GetDirectoryFullPath(_fileInfo.Path, _fileInfo.Name))
    End Function
    Public Overridable Function Read() As FilterGridView Implements ITariscopeViewManager.Read
        Throw New System.NotImplementedException
    End Function
End Class
