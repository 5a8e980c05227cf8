Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Info
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.Maintenance.Info", GetType(Info).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property ArchiveOperationCancelled() As String
            Get
                Return ResourceManager.GetString("ArchiveOperationCancelled", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveReadingFromDatabase() As String
            Get
                Return ResourceManager.GetString("ArchiveReadingFromDatabase", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveRemovedFromDatabase() As String
            Get
                Return ResourceManager.GetString("ArchiveRemovedFromDatabase", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveRemovedStatusCount() As String
            Get
                Return ResourceManager.GetString("ArchiveRemovedStatusCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveRemovingRecords() As String
            Get
                Return ResourceManager.GetString("ArchiveRemovingRecords", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveRestoredFromArchive() As String
            Get
                Return ResourceManager.GetString("ArchiveRestoredFromArchive", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveRestoringDataFromArchive() As String
            Get
                Return ResourceManager.GetString("ArchiveRestoringDataFromArchive", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ArchiveWritingFile() As String
            Get
                Return ResourceManager.GetString("ArchiveWritingFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Done() As String
            Get
                Return ResourceManager.GetString("Done", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
