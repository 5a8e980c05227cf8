' Default options for the FTP polling source, read and written as XML. LastDate starts in 1900, so
' a first scan is not held back by date.
Imports System.IO
Imports System.Xml.Serialization
Imports QuataRo.Shared.Archive.Enums
Imports QuataRo.Shared.Extensions

<Serializable>
Public Class FtpClientSourceSettings
    Public Property FolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "CDR")
    Public Property ServerName As String = "localhost"
    ''' <summary>
    ''' Used only when ServerName carries no port of its own.
    ''' </summary>
    Public Property Port As Integer = 22
    Public Property Login As String = "anonymous"
    Public Property Password As String = String.Empty
    Public Property RemoteFolder As String = String.Empty
    Public Property FileMask As String = "*"
    Public Property LastDate As New Date(1900, 01, 01)
    Public Property DeleteFile As Boolean = False
    Public Property DontStoreLocal As Boolean = False
    Public Property Passive As Boolean = False
    Public Property Decompress7Zip As Boolean = False
    Public Property ArchiveType As ArchiveType
    <XmlIgnore> Public Property RefreshInterval As New TimeSpan(0, 10, 0)
    ''' <summary>
    ''' TimeSpan is marked XmlIgnore and stored as ticks instead, so ten minutes round-trips as
    ''' 6,000,000,000.
    ''' </summary>
    <XmlElement("RefreshInterval")> Public Property RefreshIntervalTicks As Long
        Get
            Return Me.RefreshInterval.Ticks
        End Get
        Set(value As Long)
            Me.RefreshInterval = New TimeSpan(value)
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return Me.ToXml
    End Function
End Class
