Imports System.IO
Imports System.Threading
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Renci.SshNet.Sftp
Imports QuataRo.[Shared].Archive
Imports QuataRo.[Shared].Archive.Enums
Imports QuataRo.[Shared].Archive.Interfaces
Imports QuataRo.[Shared].Extensions

''' <summary>
''' Represents a SFTP client data source.
''' </summary>
Public Class SftpClientSource
    Inherits StreamDataSource
    Implements IDisposable

#Region " Public Constants "

    Public Const DataSourceName As String = "SFTP Client"

#End Region

#Region " Private Constants "

    Private Const HostPortDelimiter As String = ":"

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Initializes a new instance of the SftpClientSource.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _configuration = New SftpClientSourceSettings()
    End Sub

#End Region

    Private _ConfigurationType As Type = GetType(SftpClientSourceSettings)

    Public Overrides ReadOnly Property ConfigurationType() As Type
        Get
            Return _ConfigurationType
        End Get
    End Property

#Region " StreamDataSource Members "

    ''' <summary>
    ''' Gets the caps of a data source interface.
    ''' </summary>
    Public Overrides ReadOnly Property Capabilities() As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps)() From {StreamDataSourceCaps.ReceiveData, StreamDataSourceCaps.Settings}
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
            Return _configuration.ToString()
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _configuration = Serializer.FromXml(_configuration, value)
            Else
                _configuration = New SftpClientSourceSettings()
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
            Return My.Resources.SftpClient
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
        If _scannerTimer IsNot Nothing Then
            _scannerTimer.Dispose()
            _scannerTimer = Nothing
        End If
        'raise the event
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
        Return _scannerTimer IsNot Nothing
    End Function

    ''' <summary>
    ''' Opens the data source interface.
    ''' </summary>
    Public Overrides Sub Open()
        _scannerTimer = New Timer(AddressOf Timer_Elapsed)
        _scannerTimer.Change(1, Timeout.Infinite) 'start a timer
        Logger.Debug($"SFTP Client scanner opened with update interval: {_configuration.RefreshInterval}")
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    ''' <summary>
    ''' Sends a data to a data source interface.
    ''' </summary>
    ''' <param name="DataToSend">A byte array that contents a data to be sent.</param>
    Public Overrides Sub Send(ByVal DataToSend() As Byte)
    End Sub

    ''' <summary>
    ''' Releases the resources used by the data source interface.
    ''' </summary>
    ''' <param name="disposing">indicates that managed resources are to be released.</param>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' dispose managed state (managed objects).
                If _scannerTimer IsNot Nothing Then
                    Try
                        _scannerTimer.Dispose()
                    Catch
                    End Try
                    _scannerTimer = Nothing
                End If
            End If

            ' set large fields to null.
            _configuration = Nothing
        End If
        disposedValue = True
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Applies the configuration settings.
    ''' </summary>
    Private Sub ApplyConfiguration()
        If IsOpened Then
            Close()
            Open()
        End If
    End Sub

    ''' <summary>
    ''' Writes data from file to event
    ''' </summary>
    ''' <param name="data">The data array defined by <paramref name="count"/> 
    ''' parameter. It read from a file as a stream of raw data.</param>
    ''' <param name="offset">The offset in data array.</param>
    ''' <param name="count">The number of bytes to read from the file.</param>
    ''' <remarks>Using the offset and count parameters, it possible to trimming 
    ''' data array in END of row</remarks>
    Private Sub SFtp_FileWrite(ByVal data As Byte(), ByVal offset As Integer, ByVal count As Integer)
        Dim modify As Byte()
        If count < data.Length Then
            modify = New Byte(count - 1) {}
            Array.Copy(data, offset, modify, 0, count)
        Else
            modify = data
        End If

        OnReceiveData(Me, New DataSourceReceiveEventArgs(modify))
    End Sub

    ''' <summary>
    ''' Gets the local path for a remote file name inside the local folder.
    ''' </summary>
    ''' <param name="fileName">The remote file name.</param>
    ''' <returns>The full local path, or Nothing if it does not lie inside the local folder.</returns>
    Private Function GetLocalPath(ByVal fileName As String) As String
        Dim baseFolder As String = Path.GetFullPath(_configuration.FolderName)
        Dim localPath As String = Path.GetFullPath(Path.Combine(baseFolder, fileName))
        Dim prefix As String = baseFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) &
                               Path.DirectorySeparatorChar
        If Not localPath.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If
        Return localPath
    End Function

    Private Function GetSftpClient() As SftpClient
        Dim client As SftpClient
        If _configuration.AuthMethod = AuthMethodEnum.PasswordFix Then
            client = New SftpClient(_configuration.ServerName, _configuration.Port, _configuration.Login, _configuration.Password)
        Else
            Dim passwordKeyBoardMethod = New KeyboardInteractiveAuthenticationMethod(_configuration.Login)
            Dim passwordMethod = New PasswordAuthenticationMethod(_configuration.Login, _configuration.Password)

            AddHandler passwordKeyBoardMethod.AuthenticationPrompt, Sub(sender, e)
                                                                        For Each prompt As AuthenticationPrompt In e.Prompts
                                                                            If prompt.Request.IndexOf("Password:",
                                                                                StringComparison.InvariantCultureIgnoreCase) <> -1 Then
                                                                                prompt.Response = _configuration.Password
                                                                            End If
                                                                        Next
                                                                    End Sub
            client = New SftpClient(New ConnectionInfo(_configuration.ServerName, _configuration.Port,
                                   _configuration.Login, New AuthenticationMethod() {passwordMethod, passwordKeyBoardMethod}))
        End If
        Return client
    End Function

    ''' <summary>
    ''' Callback for scanner timer.
    ''' </summary>
    ''' <param name="state">The timer state.</param>
    Private Sub Timer_Elapsed(ByVal state As Object)
        _scannerTimer.Change(Timeout.Infinite, Timeout.Infinite) 'stop a timer
        Try
            OnMessage(Me, New DataSourceMessageEventArgs($"Scan start, LastDate={_configuration.LastDate}"))

            'connect
            Using client = GetSftpClient()
                client.Connect()

                Dim maxDate As DateTime = _configuration.LastDate
                Directory.CreateDirectory(_configuration.FolderName)
                For Each remoteFile As SftpFile In client.ListDirectory(_configuration.RemoteFolder)
                    If (remoteFile.IsRegularFile AndAlso remoteFile.Name.IsLike(_configuration.FileMask) AndAlso
                        remoteFile.LastWriteTimeUtc > _configuration.LastDate) Then
                        Logger.Info($"File: {remoteFile.Name} date: {remoteFile.LastWriteTimeUtc}")

                        ' get a file
                        Logger.Debug($"Processing file: {remoteFile.Name}")
                        Dim localPath As String = GetLocalPath(remoteFile.Name)
                        If localPath Is Nothing Then
                            Logger.Error($"File name does not lie inside the local folder: {remoteFile.Name}")
                            Continue For
                        End If
                        Using ms = New MemoryStream()
                            ' read files and it fill to event
                            client.DownloadFile(remoteFile.FullName, ms)
                            ms.Position = 0

                            If _configuration.Decompress7Zip Then
                                Try
                                    'and get new file name
                                    Dim modify As String = localPath
                                    ' extract archive to path destination
                                    Using unpaker As IUnpacker = UnpackerFactory.GetUnpacker(_configuration.ArchiveType)
                                        Dim source = Path.GetTempFileName()
                                        File.WriteAllBytes(source, ms.ToArray())
                                        unpaker.Unpack(source, modify)
                                        File.Delete(source)
                                    End Using
                                    OnReceiveData(Me, New DataSourceReceiveEventArgs(File.ReadAllBytes(modify)))
                                    If _configuration.DontStoreLocal Then
                                        File.Delete(modify)
                                    End If
                                Catch ex As Exception
                                    Logger.Exception(ex)
                                    Throw
                                End Try
                            Else
                                ' read file data and write down
                                Using reader As BinaryReader = New BinaryReader(ms)
                                    Dim stream As Stream = New MemoryStream()
                                    Dim writer As BinaryWriter = Nothing
                                    If Not _configuration.DontStoreLocal Then
                                        stream = File.Create(localPath)
                                        writer = New BinaryWriter(stream)
                                    End If
                                    Using stream
                                        Do While (True)
                                            Try
                                                Dim modify = reader.ReadBytes(5000)
                                                If (modify.Length = 0) Then Exit Do
                                                OnReceiveData(Me, New DataSourceReceiveEventArgs(modify))
                                                If Not _configuration.DontStoreLocal Then
                                                    writer.Write(modify)
                                                End If
                                            Catch ex As EndOfStreamException
                                                Exit Do
                                            End Try
                                        Loop
                                    End Using
                                End Using
                            End If
                        End Using

                        ' and remove a file on SOURCE
                        If _configuration.DeleteFile Then
                            Try
                                ' delete from SFtp server
                                client.DeleteFile(remoteFile.FullName)
                                Logger.Info($"File deleted from SFTP: {remoteFile.Name}")
                            Catch ex As Exception
                                Logger.Error("Delete file on server error:")
                                Logger.Exception(ex)
                            End Try
                        End If

                        If (remoteFile.LastWriteTimeUtc > maxDate) Then
                            maxDate = remoteFile.LastWriteTimeUtc
                        End If

                        OnMessage(Me, New DataSourceMessageEventArgs($"File {remoteFile.Name} processed, Date={remoteFile.LastWriteTimeUtc}."))
                    End If
                Next

                If (maxDate > _configuration.LastDate) Then
                    _configuration.LastDate = maxDate
                End If

                OnMessage(Me, New DataSourceMessageEventArgs($"All files processed, LastDate={_configuration.LastDate}, Next scan after {_configuration.RefreshInterval}."))

                Try
                    client.Disconnect()
                Catch
                End Try
            End Using
        Catch ex As Exception
            'catch and log an error
            OnError(Me, New DataSourceMessageEventArgs($"{ex.Message}"))
        Finally
            Try
                OnSaveConfiguration(Me, New EventArgs())
                _scannerTimer.Change(CType(_configuration.RefreshInterval.TotalMilliseconds, Integer), Timeout.Infinite) 'restart a timer
            Catch ex As Exception
                OnError(Me, New DataSourceMessageEventArgs($"{ex.Message}"))
            End Try
        End Try
    End Sub

#End Region

    Private _configuration As SftpClientSourceSettings
    Private _scannerTimer As Timer
    Private disposedValue As Boolean ' To detect redundant calls
End Class

''' <summary>
''' Settings of the SFTP client data source.
''' </summary>
<Serializable>
Public Class SftpClientSourceSettings

    Public Sub New()
    End Sub

    Public Property Decompress7Zip As Boolean = False
    Public Property DeleteFile As Boolean = False
    Public Property DontStoreLocal As Boolean = False
    Public Property FileMask As String = "*"

#Region " Properties "
    Public Property FolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "CDR")
    Public Property LastDate As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)

    Public Property Login As String = "anonymous"
    Public Property Passive As Boolean = False
    Public Property Password As String = String.Empty
    Public Property Port As Integer = 22
    Public Property AuthMethod As Integer = AuthMethodEnum.PasswordFix

    Public Property ArchiveType As ArchiveType
    <Xml.Serialization.XmlIgnore>
    Public Property RefreshInterval As TimeSpan = New TimeSpan(0, 10, 0)
    <Xml.Serialization.XmlElement("RefreshInterval")> 'serialize as Int64 XML Element
    Public Property RefreshIntervalTicks As Long
        Get
            Return RefreshInterval.Ticks
        End Get
        Set(value As Long)
            RefreshInterval = New TimeSpan(value)
        End Set
    End Property

    Public Property RemoteFolder As String = String.Empty

    Public Property ServerName As String = "localhost"

#End Region

    Public Overrides Function ToString() As String
        Return Serializer.ToXml(Me)
    End Function

End Class
