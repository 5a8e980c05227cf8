Imports System.IO
Imports System.Net
Imports Nuane.Net
Imports QuataRo.[Shared].Extensions

Public Class SFtpServerSourse
    Inherits StreamDataSource
    Implements IDisposable

#Region " Public Constants "

    Public Const DataSourceName As String = "SFTP Server"

#End Region

#Region " Private Constants "

    ' String constants
    Private Const HostPortDelimiter As String = ":"

    Private Const SFtpPathSeparator As String = "/"
    Private Const ReadFileDelay As Integer = 2000
    Private Const MaxFilesCount As Integer = 100000
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Initializes a new instance of the SFtpServerSourse.
    ''' </summary>
    Public Sub New()
        _config = New SFtpServerSourceSettings()
        _watcher = New FileSystemWatcher()
        _timersDictionary = New Dictionary(Of String, Threading.Timer)()
        _ConfigurationType = GetType(SFtpServerSourceSettings)
    End Sub

#End Region

#Region " IStreamDataSource Members "

    ''' <summary>
    ''' Gets the caps of a data source interface.
    ''' </summary>
    Public Overrides ReadOnly Property Capabilities() As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps)() From {
                StreamDataSourceCaps.ReceiveData,
                StreamDataSourceCaps.Settings
            }
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets configuration string of the data source interface.
    ''' </summary>
    ''' <remarks>
    ''' With aid of this property, the configuration can be done for all data source interfaces in a same way.
    ''' Getting of this property should returns a string whose format is described below 
    ''' ("Interface specific configuration" part).
    ''' Setting of this property should parsing an incoming string and sets an interface to using with this
    ''' settings.
    ''' This property can be called even if the interface is already opened connected. In more cases, in this
    ''' situations is needed to call interface "Stop" and "Start" again with new settings (or applies its without 
    ''' this restart if it is possible).
    ''' </remarks>
    Public Overrides Property Configuration() As String
        Get
            SyncLock _config.FilesDictionary
                Return _config.ToString()
            End SyncLock
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _config = Serializer.FromXml(_config, value)
            Else
                _config = New SFtpServerSourceSettings()
            End If

            ApplyConfiguration()
        End Set
    End Property

    ''' <summary>
    ''' Gets a stream of a data source interface whose data can be read (or NULL Nothing in Visual Basic,
    ''' if a stream cannot be provided).
    ''' </summary>
    Public Overrides ReadOnly Property DataStream() As Stream
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets a common (short) textual description of the physical data source interface.
    ''' </summary>
    Public Overrides ReadOnly Property InterfaceDescription() As String
        Get
            Return My.Resources.SftpServer
        End Get
    End Property

    ''' <summary>
    ''' Gets a name of the physical data source interface.
    ''' </summary>
    Public Overrides ReadOnly Property InterfaceName() As String
        Get
            Return DataSourceName
        End Get
    End Property

    ''' <summary>
    ''' Closes the data source interface.
    ''' </summary>
    Public Overrides Sub Close()
        If IsOpened() Then
            _sftpServer.Stop()
            _watcher?.Dispose()
            _sftpServer = Nothing
            _watcher = Nothing
        End If

        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    ''' <summary>
    ''' Releases all resources used by the data source interface.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Checks the data source interface is opened now.
    ''' </summary>
    ''' <returns>True if the interface is opened; otherwise, false.</returns>
    Public Overrides Function IsOpened() As Boolean
        Return _sftpServer IsNot Nothing
    End Function

    ''' <summary>
    ''' Opens the data source interface.
    ''' </summary>
    Public Overrides Sub Open()
        _sftpServer = New SftpServer()
        Dim publicKey = SshKey.Generate(SshKeyAlgorithm.RSA, 2048)
        Dim publicKeyPath = SshKey.Generate(SshKeyAlgorithm.DSS, 1024)

        _sftpServer.Keys.Add(publicKey)
        _sftpServer.Keys.Add(publicKeyPath)
        _sftpServer.LogLevel = Nuane.Logging.LogLevel.Off

        _sftpServer.Users.Add(New SshUser(_config.Login, _config.Password, _config.FolderName))
        _sftpServer.Bindings.Add(IPAddress.IPv6Any, _config.PortNumber)
        _sftpServer.Bindings.Add(IPAddress.Any, _config.PortNumber)
        _sftpServer.Start()

        If Not Directory.Exists(_config.FolderName) Then
            Directory.CreateDirectory(_config.FolderName)
        End If

        If _watcher Is Nothing Then
            _watcher = New FileSystemWatcher()
        End If
        RunFileWatcher()

        Logger.Status($"SFTP Server opened at port {_config.PortNumber} with root: {_config.FolderName}")

        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    ''' <summary>
    ''' Releases the resources used by the data source interface.
    ''' </summary>
    ''' <param name="disposing">indicates that managed resources are to be released.</param>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' dispose managed state (managed objects).
                If _sftpServer IsNot Nothing Then
                    Try
                        Close()
                    Catch
                    End Try

                    _sftpServer = Nothing
                End If

                ' stop the pending file reads, which would run after the settings are gone.
                SyncLock _timersDictionary
                    For Each timer As Threading.Timer In _timersDictionary.Values
                        timer.Dispose()
                    Next
                End SyncLock

                ' set large fields to null.
            End If
        End If

        _config = Nothing
        disposedValue = True
    End Sub

    Private _ConfigurationType As Type

    Public Overrides ReadOnly Property ConfigurationType() As Type
        Get
            Return _ConfigurationType
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Applies the configuration settings.
    ''' </summary>
    Private Sub ApplyConfiguration()
        If (IsOpened()) Then
            Close()
            Open()
        End If
    End Sub

    ''' <summary>
    ''' Parse file data on raw data/
    ''' </summary>
    ''' <param name="data">The data array defined by <paramref name="count" />
    ''' parameter. It read from a file as a stream of raw data.</param>
    ''' <param name="offset">The offset in data array.</param>
    ''' <param name="count">The number of bytes to read from the file.</param>
    ''' <remarks>Using the offset and count parameters, it possible to trimming 
    ''' data array in END of row</remarks>
    Private Sub WriteDataFromFile(ByVal data As Byte(), ByVal offset As Integer, ByVal count As Long)
        Dim modify As Byte()
        If (count < data.Length) Then
            modify = New Byte(Convert.ToByte(count - 1)) {}
            Array.Copy(data, offset, modify, 0, count)
        Else
            modify = data
        End If

        OnReceiveData(Me, New DataSourceReceiveEventArgs(modify))
    End Sub

    ''' <summary>
    ''' Reading updated data content from file
    ''' </summary>
    ''' <param name="path">The file path from which content will be read</param>
    ''' <param name="position">The position in bytes from which to start getting content</param>
    Private Sub ReadFile(ByVal path As String, ByVal position As Long)
        Using stream As FileStream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' Access to the last changes in the file
            stream.Seek(position, SeekOrigin.Begin)
            ' Read and send stream through protocol
            Dim byteToRead As Byte() = New Byte(CInt(stream.Length - stream.Position - 1)) {}
            stream.Read(byteToRead, 0, byteToRead.Length)
            WriteDataFromFile(byteToRead, 0, stream.Length)
        End Using
    End Sub

    ''' <summary>
    ''' Occurs when the file write to the folder readen for SFTP server 
    ''' and trying validate changes file content.
    ''' </summary>
    ''' <param name="source">The source of the event.</param>
    ''' <param name="e">The <see cref="System.IO.FileSystemEventArgs" /> instance containing the event data.</param>
    ''' <remarks>An developer task on this event is to use a time delay which will suppress multiple
    ''' executions of this event in one time</remarks>
    Private Sub OnChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        Try
            SyncLock _timersDictionary
                Logger.Debug($"File system reported changed file: {e.FullPath}")

                ' Delayed start a file change detection
                If _timersDictionary.ContainsKey(e.FullPath) Then
                    _timersDictionary(e.FullPath).Change(ReadFileDelay, Threading.Timeout.Infinite)
                Else
                    _timersDictionary(e.FullPath) =
                        New Threading.Timer(New Threading.TimerCallback(AddressOf DiscoverFileChanges),
                                        e.FullPath, ReadFileDelay, Threading.Timeout.Infinite)
                End If
            End SyncLock

        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Determines whether a file is changed and sends updates only for the added content to the file.
    ''' </summary>
    ''' <param name="pathFile">File path that vas changed.</param>
    Private Sub DiscoverFileChanges(ByVal pathFile As Object)
        Dim previousSize As Long
        Dim startPosition As Long

        Dim fullPath As String = pathFile.ToString()
        Dim changedSize As Long

        Try
            changedSize = New IO.FileInfo(fullPath).Length

            ' Set changedSize as 0, if a file was overwritten 
            SyncLock _config.FilesDictionary
                If _config.FilesDictionary.ContainsKey(fullPath) Then
                    previousSize = _config.FilesDictionary(fullPath).Size

                    If previousSize > changedSize Then
                        startPosition = 0
                    Else
                        startPosition = previousSize
                    End If
                End If
            End SyncLock

            Logger.Debug($"Reading updated data content from file: {pathFile}")
            ReadFile(fullPath, startPosition)
        Catch ex As Exception
            Logger.Exception(ex)
        End Try

        SyncLock _timersDictionary
            _timersDictionary(fullPath).Dispose()
            _timersDictionary.Remove(fullPath)

            Logger.Debug($"File: {pathFile}; Size {changedSize}")
            SyncLock _config.FilesDictionary
                _config.FilesDictionary(fullPath) = New SFtpServerFileDescription() With {
                    .Path = fullPath,
                    .Size = changedSize
                }
            End SyncLock
        End SyncLock
    End Sub

    ''' <summary>
    ''' Occurs when a file is created in the watched folder by client, who connects to the SFTP server.
    ''' </summary>
    ''' <param name="source">The source of the event.</param>
    ''' <param name="e">The <see cref="System.IO.FileSystemEventArgs" /> instance containing the event data.</param>
    Private Sub OnCreated(ByVal source As Object, ByVal e As FileSystemEventArgs)
        Logger.Debug($"File: {e.Name} created to {e.FullPath}")

        Try

            SyncLock _config.FilesDictionary
                If _config.FilesDictionary.Count > MaxFilesCount Then
                    Dim fileSearchOldestFile = _config.FilesDictionary.First()
                    _config.FilesDictionary.Remove(fileSearchOldestFile.Key)
                End If

                Dim fileSize As Long = New IO.FileInfo(e.FullPath).Length
                _config.FilesDictionary(e.FullPath) = New SFtpServerFileDescription() With {
                    .Path = e.FullPath,
                    .Size = fileSize
                }
            End SyncLock
            ReadFile(e.FullPath, 0)
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when a file is deleted in the watched folder.
    ''' </summary>
    ''' <param name="source">The source of the event.</param>
    ''' <param name="e">The <see cref="System.IO.FileSystemEventArgs" /> instance containing the event data.</param>
    Private Sub OnDeleted(ByVal source As Object, ByVal e As FileSystemEventArgs)
        Logger.Debug($"File: {e.Name} deleted from {e.FullPath}")

        Try
            SyncLock _config.FilesDictionary

                If _config.FilesDictionary.ContainsKey(e.FullPath) Then _config.FilesDictionary.Remove(e.FullPath)
            End SyncLock
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when a file or directory in the watched folder is renamed.
    ''' </summary>
    ''' <param name="source">The source of the event.</param>
    ''' <param name="e">The <see cref="System.IO.RenamedEventArgs" /> instance containing the event data.</param>
    Private Sub OnRenamed(ByVal source As Object, ByVal e As RenamedEventArgs)
        Logger.Debug($"File: {e.OldFullPath} renamed to {e.FullPath}")

        Try
            Dim fileSize As Long = New IO.FileInfo(e.FullPath).Length

            SyncLock _config.FilesDictionary

                If _config.FilesDictionary.ContainsKey(e.OldFullPath) Then _config.FilesDictionary.Remove(e.OldFullPath)
                _config.FilesDictionary(e.FullPath) = New SFtpServerFileDescription() With {
                    .Path = e.FullPath,
                    .Size = fileSize
                }
            End SyncLock
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    Private Function GetFiles(ByVal pathFolder As String) As List(Of SFtpServerFileDescription)
        Dim filePaths As String() = Directory.GetFiles(pathFolder, _config.FileMask, SearchOption.AllDirectories)
        Dim directoryPath As String = Path.GetDirectoryName(filePaths(0))
        Dim files As List(Of SFtpServerFileDescription) = New List(Of SFtpServerFileDescription)()

        For Each filePath As String In filePaths
            Dim fileDescription As SFtpServerFileDescription =
                    New SFtpServerFileDescription() With {
                        .Path = filePath,
                        .Size = New FileInfo(filePath).Length
                    }
            files.Add(fileDescription)
        Next

        Return files
    End Function

    ''' <summary>
    ''' Run watcher for new files in the assigned SFTP server folder
    ''' </summary>
    Private Sub RunFileWatcher()
        _watcher.Path = _config.FolderName
        _watcher.NotifyFilter = NotifyFilters.DirectoryName Or NotifyFilters.FileName Or
                                NotifyFilters.LastWrite Or NotifyFilters.Size
        _watcher.Filter = _config.FileMask

        AddHandler _watcher.Changed, AddressOf OnChanged
        AddHandler _watcher.Created, AddressOf OnCreated
        AddHandler _watcher.Deleted, AddressOf OnDeleted
        AddHandler _watcher.Renamed, AddressOf OnRenamed
        _watcher.EnableRaisingEvents = True
    End Sub

#End Region

#Region " Private Variables "

    Private _config As SFtpServerSourceSettings
    Private _sftpServer As SftpServer
    Private _watcher As FileSystemWatcher

    Private ReadOnly _timersDictionary As Dictionary(Of String, Threading.Timer)
    Private disposedValue As Boolean ' To detect redundant calls

#End Region

End Class
