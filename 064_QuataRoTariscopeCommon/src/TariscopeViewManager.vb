' Persists one saved grid view as an XML file at <root>\<Path>\<Name>.xml for the FileInfoBase it
' wraps. Save writes the FilterGridView held by the info, and Read loads the file fresh on each
' call. Move and Rename are built from Read, Save and Delete, and they keep the file location, the
' info object and the view's own fields in step. Each operation logs failures and rethrows them.
Imports System.IO
Imports QuataRo.Shared
Public Class TariscopeViewManager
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
        Return Path.Combine(_saveViewPath, Path.Combine(relationPath, name))
    End Function

    Private Function GetFullPath(relationPath As String, name As String) As String
        ' The .xml extension is appended to the combined directory path, so root Views with Path A
        ' and Name V gives Views\A\V.xml.
        Return String.Format("{0}.xml", GetDirectoryFullPath(relationPath, name))
    End Function

    Public Overridable Sub Delete() Implements ITariscopeViewManager.Delete
        Try
            File.Delete(GetFullPath(_fileInfo.Path, _fileInfo.Name))
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads the view, saves it at the new location, then deletes the old file. The RelativePath
    ''' stored in the XML is updated to newPath\Name. If Save fails, the old file is kept.
    ''' </summary>
    Public Overridable Sub Move(newPath As String) Implements ITariscopeViewManager.Move
        Try
            Dim view As FilterGridView = Read()
            Dim oldFile As String = GetFullPath(_fileInfo.Path, _fileInfo.Name)
            view.RelativePath = Path.Combine(newPath, _fileInfo.Name)
            _fileInfo.Path = newPath
            TryCast(_fileInfo, ViewInfo).View = view
            Save()
            ' Deletion is skipped when the old and new paths resolve to the same file, compared
            ' ignoring case. This happens when moving into the current folder, where deleting
            ' would remove the file just saved.
            If Not String.Equals(Path.GetFullPath(oldFile), Path.GetFullPath(GetFullPath(_fileInfo.Path, _fileInfo.Name)), StringComparison.OrdinalIgnoreCase) Then
                File.Delete(oldFile)
            End If
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Read comes before Delete because Delete removes the only copy on disk. The view's Name and
    ''' the file name both become NewName, while RelativePath stays unchanged.
    ''' </summary>
    Public Overridable Sub Rename(NewName As String) Implements ITariscopeViewManager.Rename
        Try
            Dim view As FilterGridView = Read()
            Delete()
            view.Name = NewName
            _fileInfo.Name = NewName
            TryCast(_fileInfo, ViewInfo).View = view
            Save()
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub
    Public Overridable Sub Save() Implements ITariscopeViewManager.Save
        Try
            ' _fileInfo must be a ViewInfo. Otherwise TryCast yields Nothing and reading View
            ' throws NullReferenceException.
            Serializer.ToXMLFile(TryCast(_fileInfo, ViewInfo).View, GetFullPath(_fileInfo.Path, _fileInfo.Name))
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub
    Public Overridable Function Exist() As Boolean Implements ITariscopeViewManager.Exist
        Try
            Return File.Exists(GetFullPath(_fileInfo.Path, _fileInfo.Name))
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Function
    Public Overridable Function Read() As FilterGridView Implements ITariscopeViewManager.Read
        Try
            Return Serializer.FromXMLFile(Of FilterGridView)(New FilterGridView, GetFullPath(_fileInfo.Path, _fileInfo.Name))
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Function
End Class
