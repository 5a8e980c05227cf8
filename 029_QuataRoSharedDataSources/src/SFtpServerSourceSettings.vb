Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.IO
Imports System.Linq
Imports QuataRo.Shared.Archive
Imports QuataRo.Shared.Extensions
Imports FluentFTP

''' <summary>
''' Holds connection settings (file mask, folder, login, password, port) plus a set of file
''' descriptions keyed by each description's Path, and turns itself into XML through ToString.
''' FilesDictionary is the only real store of file descriptions. Files and FilesArray are views
''' built from it on every read, and they replace it on every write. XML serialization skips the
''' dictionary and the list, and it goes only through FilesArray, so reading the XML back rebuilds
''' the dictionary through the Files setter.
''' </summary>
<Serializable>
Public Class SFtpServerSourceSettings

    ''' <summary>
    ''' Defaults used when no XML has been applied. The dictionary is created here so that Files and
    ''' FilesArray work on a fresh instance instead of failing on a Nothing dictionary.
    ''' </summary>
    Public Sub New()
        FileMask = "*"
        FolderName = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), "CDR")
        Login = "anonymous"
        Password = String.Empty
        PortNumber = 22

        FilesDictionary = New Dictionary(Of String, SFtpServerFileDescription)
    End Sub

    Private _FileMask As String
    Public Property FileMask As String
        Get
            Return _FileMask
        End Get
        Set(value As String)
            _FileMask = value
        End Set
    End Property


    Private _FolderName As String
    Public Property FolderName As String
        Get
            Return _FolderName
        End Get
        Set(value As String)
            _FolderName = value
        End Set
    End Property

    Private _Login As String
    Public Property Login As String
        Get
            Return _Login
        End Get
        Set(value As String)
            _Login = value
        End Set
    End Property

    Private _Password As String
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property

    Private _PortNumber As Integer
    Public Property PortNumber As Integer
        Get
            Return _PortNumber
        End Get
        Set(value As Integer)
            _PortNumber = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property Files As List(Of SFtpServerFileDescription)
        Get
            ' Builds a new list on each read, so adding to or removing from the returned list
            ' leaves the settings unchanged; assign the list back to Files to store changes.
            Return FilesDictionary.Values.ToList()
        End Get
        Set(value As List(Of SFtpServerFileDescription))
            ' Replaces the whole dictionary, keyed by Path. Two items with the same Path, or an
            ' item whose Path is Nothing, make ToDictionary throw, and a Nothing list throws as
            ' well.
            FilesDictionary = value.ToDictionary(Of String)(Function(ByVal x As SFtpServerFileDescription) x.Path)
        End Set
    End Property

    ''' <summary>
    ''' Array form of Files stored in XML under the element name Files, so that the read items are
    ''' passed to the setter and rebuild the dictionary.
    ''' </summary>
    <XmlArray("Files")>
    Public Property FilesArray As SFtpServerFileDescription()
        Get
            Return Files.ToArray()
        End Get
        Set(value As SFtpServerFileDescription())
            ' A Nothing array is treated as empty, which clears all file descriptions rather than
            ' failing.
            Files = If(value, New SFtpServerFileDescription() {}).ToList()
        End Set
    End Property

    <XmlIgnore()>
    Public Property FilesDictionary As Dictionary(Of String, SFtpServerFileDescription)

    Public Overrides Function ToString() As String
        Return Serializer.ToXml(Me)
    End Function
End Class
