' Polls an FTP server on a timer and raises OnReceiveData with the bytes of new matching files,
' optionally unpacking them, keeping a local copy and deleting them on the server. Open starts a
' one-shot timer, and each tick runs Timer_Elapsed. Timer_Elapsed disarms the timer, lists
' RemoteFolder, handles files modified after LastDate, advances LastDate, raises
' OnSaveConfiguration and re-arms the timer for RefreshInterval. IsOpened only checks whether the
' timer exists, so Close also stops a running scan from taking further files. The settings object
' is shared between the Configuration setter and the timer callback.
Imports System.IO
Imports QuataRo.Shared.Archive
Imports QuataRo.Shared.Archive.Interfaces
Imports QuataRo.Shared.Extensions
Imports System.Net
Imports System.Threading
Imports FluentFTP
Imports System.Runtime.CompilerServices

Public Class FtpClientSource : Inherits StreamDataSource : Implements IDisposable

    Public Const DataSourceName As String = "FTP Client"
    Public Overrides ReadOnly Property ConfigurationType As Type = GetType(FtpClientSourceSettings)
    Public Sub New()
        MyBase.New
        Me._configuration = New FtpClientSourceSettings
    End Sub
    Private Const HOST_PORT_DELIMITER As String = ":"
    ''' <summary>
    ''' Replaced as a whole by the Configuration setter and read by the timer callback on a
    ''' thread-pool thread.
    ''' </summary>
    Private _configuration As FtpClientSourceSettings = Nothing
    Private _scannerTimer As Threading.Timer
    ''' <summary>
    ''' A fresh list is built on every read.
    ''' </summary>
    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.Settings, StreamDataSourceCaps.ReceiveData}
        End Get
    End Property
    Public Overrides Property Configuration As String
        Get
            Return _configuration.ToString
        End Get
        Set(value As String)
            ' Non-empty XML goes through Serializer.FromXml along with the current settings, while
            ' an empty value or Nothing resets everything to defaults. In both cases
            ' ApplyConfiguration makes the change take effect.
            If Not String.IsNullOrEmpty(value) Then
                _configuration = Serializer.FromXml(Of FtpClientSourceSettings)(_configuration, value)
            Else
                _configuration = New FtpClientSourceSettings
            End If
            Me.ApplyConfiguration()
        End Set
    End Property

    ''' <summary>
    ''' Always Nothing, because data leaves this source through OnReceiveData events.
    ''' </summary>
    Public Overrides ReadOnly Property DataStream As Stream
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property InterfaceDescription As String
        Get
            Return My.Resources.FTPClient
        End Get
    End Property
    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return DataSourceName
        End Get
    End Property

    ''' <summary>
    ''' Disposing the timer stops future scans. The Closed event is raised even when the source was
    ''' never opened.
    ''' </summary>
    Public Overrides Sub Close()
        If _scannerTimer IsNot Nothing Then
            _scannerTimer.Dispose
            _scannerTimer = Nothing
        End If
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    Public Overrides Function IsOpened() As Boolean
        Return _scannerTimer IsNot Nothing
    End Function

    Public Overrides Sub Open()
        ' The timer is created without a due time, so nothing runs until Change arms it. The first
        ' scan starts after 1 ms, and the Infinite period makes each tick one-shot until
        ' Timer_Elapsed re-arms it.
        _scannerTimer = New Threading.Timer(AddressOf Timer_Elapsed)
        _scannerTimer.Change(1, Timeout.Infinite)
        Logger.Debug($"FTP Client scanner opened with update interval: {_configuration.RefreshInterval}")
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Public Overrides Sub Send(DataToSend() As Byte)
    End Sub

    ''' <summary>
    ''' Resolves fileName inside folderName and throws for any name that escapes it. For example,
    ''' folder C:\data and name ..\x give C:\x, which lacks the prefix C:\data\ and so throws.
    ''' Trimming the separator and adding one back makes C:\data and C:\data\ behave alike, and it
    ''' stops C:\data2\x from passing. An empty folder means the current directory, and the
    ''' comparison is case-sensitive.
    ''' </summary>
    Private Shared Function GetLocalFilePath(folderName As String, fileName As String) As String
        Dim baseFolder As String = Path.GetFullPath(If(String.IsNullOrEmpty(folderName), ".", folderName))
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseFolder, fileName))
        Dim prefix As String = baseFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not fullPath.StartsWith(prefix, StringComparison.Ordinal) Then
            Throw New IOException($"File name {fileName} resolves outside of folder {baseFolder}")
        End If
        Return fullPath
    End Function
    ''' <summary>
    ''' A running source is restarted so that new server or interval settings apply from the next
    ''' scan. A closed source stays closed.
    ''' </summary>
    Private Sub ApplyConfiguration()
        If Me.IsOpened Then
            Me.Close
            Me.Open
        End If
    End Sub
    Private Sub Timer_Elapsed(state As Object)
        ' Disarming first keeps a slow scan from overlapping the next tick; the Finally block
        ' re-arms the timer.
        _scannerTimer.Change(Timeout.Infinite, Timeout.Infinite)
        Try
            OnMessage(Me, New DataSourceMessageEventArgs($"Scan start, LastDate={_configuration.LastDate}"))
            Dim host As String = _configuration.ServerName
            Dim port As Integer = 0
            ' A port written in ServerName takes precedence over Port. When a colon is present,
            ' the port comes from the text SubstringFrom returns, converted to Integer implicitly.
            ' Host is then reduced with SubstringUntil before connecting.
            If host.Contains(HOST_PORT_DELIMITER) Then
                port = host.SubstringFrom(HOST_PORT_DELIMITER)
            Else
                port = _configuration.Port
            End If
            host = host.SubstringUntil(HOST_PORT_DELIMITER)
            ' Passive selects AutoPassive; otherwise AutoActive is used.
            Dim connectionType As FtpDataConnectionType = FluentFTP.FtpDataConnectionType.AutoActive
            If _configuration.Passive Then
                connectionType = FtpDataConnectionType.AutoPassive
            End If
            Using ftp As New FtpClient With {.Host = host, .Port = port, .Credentials = New NetworkCredential(_configuration.Login, _configuration.Password), .Config = New FtpConfig With {.DataConnectionType = connectionType}}

                ftp.Connect()
                ' Tracks the newest modified time seen in this scan. LastDate stays fixed during
                ' the loop, so every item is compared against the same cutoff.
                Dim latestDate As Date = _configuration.LastDate
                Dim ftpitems = ftp.GetListing(_configuration.RemoteFolder, FtpListOption.AllFiles)

                For Each item In ftpitems
                    Logger.Info($"File: {item.Name} date: {item.Modified}")
                    ' Only plain files that match FileMask and are strictly newer than LastDate
                    ' are taken, so a file dated exactly LastDate is skipped. The timer check
                    ' stops new files from being taken once Close has run mid-scan.
                    If item.Type = FtpObjectType.File AndAlso item.Name.IsLike(_configuration.FileMask) AndAlso
                        item.Modified > _configuration.LastDate AndAlso _scannerTimer IsNot Nothing Then
                        Logger.Debug($"Processing file: {item.Name}")
                        Using ms As New MemoryStream
                            ftp.DownloadStream(ms, item.FullName)
                            ' Rewinds after the download so reading starts at the first byte.
                            ms.Position = 0
                            If _configuration.Decompress7Zip Then
                                Try
                                    ' Errors in this branch are logged and end the scan, so the
                                    ' remote file is kept and the next scan sees it again.
                                    Dim outputFileName As String = GetLocalFilePath(_configuration.FolderName, item.Name)
                                    Using unpacker As IUnpacker = UnpackerFactory.GetUnpacker(_configuration.ArchiveType)
                                        ' The unpacker works on file paths, so the download is
                                        ' first written to a temporary file.
                                        Dim tmpName As String = Path.GetTempFileName
                                        File.WriteAllBytes(tmpName, ms.ToArray)
                                        unpacker.Unpack(tmpName, outputFileName)
                                        File.Delete(tmpName)
                                    End Using
                                    ' The unpacked output is read back whole and sent as one
                                    ' event, unlike the chunked branch below.
                                    OnReceiveData(Me, New DataSourceReceiveEventArgs(File.ReadAllBytes(outputFileName)))
                                    If _configuration.DontStoreLocal Then
                                        File.Delete(outputFileName)
                                    End If
                                Catch ex As Exception
                                    Logger.Exception(ex)
                                    Throw
                                End Try
                            Else
                                ' With DontStoreLocal set, oStream stays a discarded MemoryStream
                                ' and bw stays Nothing, so only events are raised.
                                Using br As New BinaryReader(ms)
                                    Dim oStream As Stream = New MemoryStream
                                    Dim bw As BinaryWriter = Nothing
                                    If Not _configuration.DontStoreLocal Then
                                        oStream = File.Create(GetLocalFilePath(_configuration.FolderName, item.Name))
                                        bw = New BinaryWriter(oStream)
                                    End If
                                    Using oStream
                                        Do
                                            Try
                                                ' Reads at most 5000 bytes at a time. A 12,000-byte
                                                ' file yields chunks of 5000, 5000 and 2000, and the
                                                ' empty read that follows ends the loop.
                                                Dim buff() As Byte = br.ReadBytes(5000)
                                                If buff.Length = 0 Then
                                                    Exit Do
                                                End If
                                                OnReceiveData(Me, New DataSourceReceiveEventArgs(buff))
                                                If Not _configuration.DontStoreLocal Then
                                                    bw.Write(buff)
                                                End If
                                            Catch ex As EndOfStreamException
                                                Exit Do
                                            End Try
                                        Loop
                                    End Using
                                End Using
                            End If
                        End Using
                        ' Delete errors are logged and do not stop the scan or the LastDate
                        ' tracking for this file.
                        If _configuration.DeleteFile Then
                            Try
                                ftp.DeleteFile(item.FullName)
                                Logger.Info($"File deleted from FTP: {item.Name}")
                            Catch ex As Exception
                                Logger.Error($"Delete file on server error:")
                                Logger.Exception(ex)
                            End Try
                        End If
                        If item.Modified > latestDate Then
                            latestDate = item.Modified
                        End If
                        OnMessage(Me, New DataSourceMessageEventArgs($"File {item.Name} processed, Date={item.Modified}, Size: {item.Size}."))
                    End If
                Next
                ' LastDate only moves forward and is written once after the whole listing, so an
                ' exception during the scan leaves it unchanged.
                If latestDate > _configuration.LastDate Then
                    _configuration.LastDate = latestDate
                End If
            End Using
            OnMessage(Me, New DataSourceMessageEventArgs($"All files processed, LastDate={_configuration.LastDate}, Next scan after {_configuration.RefreshInterval}."))
        Catch ex As Exception
            ' Any failure, including a rethrown unpack error, ends the scan and is reported
            ' through OnError. The Finally block still saves the settings and re-arms the timer.
            OnError(Me, New DataSourceMessageEventArgs($"{ex.Message}"))
        Finally
            Try
                OnSaveConfiguration(Me, New EventArgs)
                ' Re-arms a single shot after RefreshInterval; for example, 10 minutes gives
                ' 600000 ms.
                _scannerTimer.Change(CLng(_configuration.RefreshInterval.TotalMilliseconds), Timeout.Infinite)
            Catch ex As Exception
                OnError(Me, New DataSourceMessageEventArgs($"{ex.Message}"))
            End Try
        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
    ''' <summary>
    ''' Only the first call disposes the timer, and errors from the timer's own Dispose are
    ''' swallowed. The settings are dropped even when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If _scannerTimer IsNot Nothing Then
                    Try
                        _scannerTimer.Dispose
                    Catch
                    End Try
                    _scannerTimer = Nothing
                End If
            End If
            _configuration = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' NOTE: Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
