' Converts between absolute and relative paths using the Windows shell function
' PathRelativePathTo, and resolves a relative path against a base. GetRelativePath classifies both
' paths through GetPathAttribute before the native call, because the call needs to know whether
' each path is a directory or a file.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text


Public Class RelativePath

    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10

    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    <DllImport("shlwapi.dll", EntryPoint:="PathRelativePathTo", SetLastError:=True)>
    Private Shared Function PathRelativePathTo(pszPath As StringBuilder, pszFrom As String, dwAttrFrom As Integer, pszTo As String, dwAttrTo As Integer) As Integer
    End Function

    ''' <summary>
    ''' Throws FileNotFoundException if either path does not exist on disk, and ArgumentException
    ''' when the native call returns zero, for example for paths on different drives.
    ''' </summary>
    Public Shared Function GetRelativePath(fromPath As String, toPath As String) As String
        Dim returnPath As String
        Dim fromAttr As Integer = GetPathAttribute(fromPath)
        Dim toAttr As Integer = GetPathAttribute(toPath)

        Dim path As New StringBuilder(260) ' MAX_PATH
        If PathRelativePathTo(path, fromPath, fromAttr, toPath, toAttr) = 0 Then Throw New ArgumentException("Paths must have a common prefix")

        ' Strips a leading ".\", so ".\data\x.txt" becomes "data\x.txt", while "..\x.txt" is kept
        ' as is.
        If path.ToString().StartsWith(".\") Then
            returnPath = path.ToString().Substring(2)
        Else 
            returnPath = path.ToString()
        End If

        Return returnPath
    End Function

    Public Shared Function GetFullPath(basePath As String, Path As String) As String
        ' Combine returns Path unchanged when it is already absolute, and GetFullPath then
        ' collapses any "..".
        Return System.IO.Path.GetFullPath(System.IO.Path.Combine(basePath, Path))
    End Function

    Private Shared Function GetPathAttribute(path As String) As Integer
        Dim di As DirectoryInfo = New DirectoryInfo(path)
        Dim attr As Integer
        ' The directory check runs first, so an existing folder always gets the directory flag.
        If di.Exists Then
            attr = FILE_ATTRIBUTE_DIRECTORY
        Else
            Dim fi As FileInfo = New FileInfo(path)
            If fi.Exists Then
                attr = FILE_ATTRIBUTE_NORMAL
            Else
                Throw New FileNotFoundException()
            End If
        End If
        Return attr
    End Function

End Class
