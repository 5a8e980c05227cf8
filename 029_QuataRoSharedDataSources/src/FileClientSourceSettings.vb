' Holds the options of a file-scanning source and the per-file records it keeps, in a form
' XmlSerializer can read and write. A TimeSpan and a Dictionary do not serialize directly, so each
' is hidden with XmlIgnore and exposed through a plain twin: RefreshInterval as a tick count, and
' the catalog as an array of ParserFileInfo.
Imports System.IO
Imports QuataRo.Shared.Extensions
Imports System.Xml.Serialization

<Serializable>
Public Class FileClientSourceSettings
    Public Property FolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "CDR")
    Public Property FileMask As String = "*"
    <XmlIgnore> Public Property RefreshInterval As New TimeSpan(0, 10, 0)
    ''' <summary>
    ''' Ten minutes is stored as 6,000,000,000 ticks, and setting this element rebuilds the TimeSpan
    ''' from that count.
    ''' </summary>
    <XmlElement("RefreshInterval")> Public Property RefreshIntervalTicks As Long
        Get
            Return Me.RefreshInterval.Ticks
        End Get
        Set(value As Long)
            Me.RefreshInterval = New TimeSpan(value)
        End Set
    End Property
    Public Property LastDate As Date = New Date(2023, 1, 1)
    Public Property ScanSubfolders As Boolean = False
    Public Property MinimizeLock As Boolean = False
    Public Property DeleteFile As Boolean = False
    Public Property CarriageOn As Boolean = False
    Public Property SavePositions As Boolean = False
    ''' <summary>
    ''' Keyed by Filename, so the catalog holds one record per file name.
    ''' </summary>
    <XmlIgnore> Public Property FilesInfoCatalog As New Dictionary(Of String, ParserFileInfo)
    <XmlIgnore> Public Property FilesInfoList As List(Of ParserFileInfo)
        Get
            ' Each read builds a new list, so adding to or removing from the returned list does
            ' not change the catalog.
            Return FilesInfoCatalog.Select(Function(x) x.Value).ToList
        End Get
        Set(value As List(Of ParserFileInfo))
            ' ToDictionary throws if two records share a Filename, and it also throws when the
            ' list is Nothing.
            FilesInfoCatalog = value.ToDictionary(Function(x) x.Filename, Function(x) x)
        End Set
    End Property
    ''' <summary>
    ''' Array form of FilesInfoList stored in XML under the element name FilesInfo, so that
    ''' the read items are passed to the setter and rebuild the catalog.
    ''' </summary>
    <XmlElement("FilesInfo")> Public Property FilesInfoArray As ParserFileInfo()
        Get
            Return Me.FilesInfoList.ToArray
        End Get
        Set(value As ParserFileInfo())
            Me.FilesInfoList = If(value, New ParserFileInfo() {}).ToList
        End Set
    End Property
    Public Property StreamFileInfo As Boolean
    Public Overrides Function ToString() As String
        Return Me.ToXml
    End Function
End Class
<Serializable>
Public Class ParserFileInfo
    Public Property Filename As String
    Public Property FileSize As Long
    Public Property LastDate As Date
End Class
