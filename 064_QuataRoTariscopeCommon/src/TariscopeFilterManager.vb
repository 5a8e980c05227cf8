' Stores named view filters as XML files, with one subfolder per view type. User filters live
' under Filters in the machine-wide Tariscope folder, and standard filters live under
' StandardFilters\<culture>. Each manager is bound to one view type. When reading, a FilterInfo
' selects the user store and a StandardFilterInfo selects the standard store, while Save, Rename,
' Delete and Exists use only the user store. The shared helpers go through every TariscopeViewType
' through TariscopeFilters.Instance.
Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography
Imports QuataRo.Shared

Public Class TariscopeFilterManager
    Implements ITariscopeFilterManager
    ''' <summary>
    ''' View type name, which is also the subfolder name inside both stores.
    ''' </summary>
    Private _viewType As String
    Private _saveFilterPath As String
    Private _saveStandardFilterPath As String
    Private Const SaveFiltersFolderName As String = "Filters"
    Private Const SaveStandardFiltersFolderName As String = "StandardFilters"

    ''' <summary>
    ''' The standard folder follows the thread's UI culture name, so de-DE gives
    ''' StandardFilters\de-DE.
    ''' </summary>
    Public Sub New(ViewType As String)
        _viewType = ViewType
        _saveFilterPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder, SaveFiltersFolderName)

        If Not Directory.Exists(_saveFilterPath) Then
            Directory.CreateDirectory(_saveFilterPath)
        End If

        Dim currentCulture As String = Thread.CurrentThread.CurrentUICulture.Name

        _saveStandardFilterPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder, SaveStandardFiltersFolderName, currentCulture)
        If Not Directory.Exists(_saveStandardFilterPath) Then
            Directory.CreateDirectory(_saveStandardFilterPath)
        End If
    End Sub
    ''' <summary>
    ''' Takes an explicit culture, which lets GetFilter(name, culture) read another culture's
    ''' standard filters without changing the thread culture.
    ''' </summary>
    Public Sub New(ViewType As String, currentCulture As String)
        _viewType = ViewType
        _saveFilterPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), SaveFiltersFolderName)

        If Not Directory.Exists(_saveFilterPath) Then
            Directory.CreateDirectory(_saveFilterPath)
        End If

        _saveStandardFilterPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), SaveStandardFiltersFolderName, currentCulture)
        If Not Directory.Exists(_saveStandardFilterPath) Then
            Directory.CreateDirectory(_saveStandardFilterPath)
        End If
    End Sub

    ''' <summary>
    ''' Creates the view-type subfolder on demand and maps a filter name to &lt;name&gt;.xml there.
    ''' The name is used as given, so it must be a valid file name.
    ''' </summary>
    Private Function GetFullPath(filterName As String) As String
        Dim filterDirectory As String = Path.Combine(_saveFilterPath, _viewType)
        If Not Directory.Exists(filterDirectory) Then
            Directory.CreateDirectory(filterDirectory)
        End If
        Return Path.Combine(filterDirectory, String.Format("{0}.xml", filterName))
    End Function

    ''' <summary>
    ''' Standard-store counterpart of GetFullPath, using the culture folder chosen at construction.
    ''' </summary>
    Private Function GetStandardFullPath(filterName As String) As String
        Dim filterDirectory As String = Path.Combine(_saveStandardFilterPath, _viewType)
        If Not Directory.Exists(filterDirectory) Then
            Directory.CreateDirectory(filterDirectory)
        End If
        Return Path.Combine(filterDirectory, String.Format("{0}.xml", filterName))
    End Function
    ''' <summary>
    ''' Concatenates the user filters and then the standard filters of each view type, in enum
    ''' order. Names can repeat across view types and between the two stores.
    ''' </summary>
    Public Shared Function EnumerateAll() As List(Of FileInfoBase)
        Dim filters As New List(Of FileInfoBase)
        For Each ViewType As TariscopeViewType In [Enum].GetValues(GetType(TariscopeViewType))
            filters.AddRange(TariscopeFilters.Instance(ViewType.ToString).Enumerate())
        Next
        Return filters
    End Function
    ''' <summary>
    ''' Searches only the user store. The first view type holding a file with this name supplies its
    ''' Filter string, and an empty string is returned when nothing matches.
    ''' </summary>
    Public Shared Function GetFilter(name As String) As String
        For Each ViewType As TariscopeViewType In [Enum].GetValues(GetType(TariscopeViewType))
            If TariscopeFilters.Instance(ViewType.ToString).Exists(name) Then
                Return TariscopeFilters.Instance(ViewType.ToString).Read(New FilterInfo() With {.Name = name}).Filter.Filter
            End If
        Next
        Return String.Empty
    End Function
    ''' <summary>
    ''' The first view type whose standard filter file exists for the given culture wins.
    ''' </summary>
    Public Shared Function GetFilter(name As String, culture As String) As String
        For Each ViewType As TariscopeViewType In [Enum].GetValues(GetType(TariscopeViewType))
            Dim manager As New TariscopeFilterManager(ViewType.ToString, culture)
            If File.Exists(manager.GetStandardFullPath(name)) Then
                Return manager.Read(New StandardFilterInfo() With {.Name = name}).Filter.Filter
            End If
        Next
        Return String.Empty
    End Function
    ''' <summary>
    ''' Fills filter.Filter from the file and returns the same object. A missing or unreadable file
    ''' is logged and rethrown.
    ''' </summary>
    Public Overridable Function Read(filter As FilterInfo) As FilterInfo Implements ITariscopeFilterManager.Read
        Try
            If TypeOf filter Is StandardFilterInfo Then
                filter.Filter = Serializer.FromXMLFile(Of ViewFilter)(New ViewFilter, GetStandardFullPath(filter.Name))
                Return filter
            Else
                filter.Filter = Serializer.FromXMLFile(Of ViewFilter)(New ViewFilter, GetFullPath(filter.Name))
            End If
            Return filter
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' As an iterator, this body, including the folder creation, runs only when the caller starts
    ''' enumerating. Items carry only a Name (the file name without extension) and an empty Path,
    ''' and Read loads the actual filter.
    ''' </summary>
    Public Overridable Iterator Function Enumerate() As IEnumerable(Of FileInfoBase) Implements ITariscopeFilterManager.Enumerate
        'custom filters
        Dim filterDirectory As String = Path.Combine(_saveFilterPath, _viewType)
        If Not Directory.Exists(filterDirectory) Then
            Directory.CreateDirectory(filterDirectory)
        End If

        'standard filters
        Dim standardFilterdirectory As String = Path.Combine(_saveStandardFilterPath, _viewType)
        If Not Directory.Exists(standardFilterdirectory) Then
            Directory.CreateDirectory(standardFilterdirectory)
        End If

        ' GetFiles lists every file, not only .xml files, so any file in the folder shows up as a
        ' filter.
        Dim filters() As String = Directory.GetFiles(filterDirectory)
        For Each filter As String In filters
            Yield New FilterInfo() With {.Path = "", .Name = Path.GetFileNameWithoutExtension(filter)}
        Next

        Dim standardfilters() As String = Directory.GetFiles(standardFilterdirectory)
        For Each filter As String In standardfilters
            Yield New StandardFilterInfo() With {.Path = "", .Name = Path.GetFileNameWithoutExtension(filter)}
        Next
    End Function
    ''' <summary>
    ''' Always writes to the user store, overwriting any file with the same name, whatever the
    ''' FilterInfo subtype.
    ''' </summary>
    Public Overridable Sub Save(filter As FilterInfo) Implements ITariscopeFilterManager.Save
        Try
            Serializer.ToXMLFile(filter.Filter, GetFullPath(filter.Name))
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Throws FileLoadException when the new name is already taken. Read has to come before Delete
    ''' because Delete removes the only copy on disk.
    ''' </summary>
    Public Overridable Sub Rename(oldName As String, nameNew As String) Implements ITariscopeFilterManager.Rename
        Try
            If Exists(nameNew) Then Throw New FileLoadException()
            Dim filter As FilterInfo = Read(New FilterInfo() With {.Name = oldName})
            Delete(oldName)
            filter.Name = nameNew
            Save(filter)
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' File.Delete does not throw for a file that is already gone, so deleting a missing filter
    ''' succeeds silently.
    ''' </summary>
    Public Overridable Sub Delete(filterName As String) Implements ITariscopeFilterManager.Delete
        Try
            File.Delete(GetFullPath(filterName))
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try
    End Sub
    Public Overridable Function Exists(filterName As String) As Boolean Implements ITariscopeFilterManager.Exists
        Return File.Exists(GetFullPath(filterName))
    End Function

End Class
Public Class TariscopeFilters
    Private Shared _instance As ITariscopeFilterManager
    ''' <summary>
    ''' Every call builds a new manager, which creates its folders if missing, so nothing is cached
    ''' between calls.
    ''' </summary>
    Public Shared Function Instance(viewType As String) As ITariscopeFilterManager
        Return New TariscopeFilterManager(viewType)
    End Function
End Class
