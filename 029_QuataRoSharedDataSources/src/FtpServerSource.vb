' Runs an embedded FTP server as a receive-only stream data source: bytes that clients upload or
' append are passed on as chunks through OnReceiveData, and are also written under a configured
' root folder unless DontStoreLocal is set. Open builds the server from FtpServerSourceSettings
' and binds a single listener on the configured port, and each new session gets handlers for
' login, listing, navigation, transfer, rename and delete commands. Client paths are virtual,
' slash-separated and kept in each session's CurrentDir. CombineFtpPath joins these paths, while
' CombineFullPath, GetFtpFullFileNamePath and IsWithinRoot map them onto disk and fall back to, or
' refuse, anything outside the root. Setting Configuration while the server is open closes and
' reopens it so the new settings take effect.
Imports System.IO
Imports QuataRo.Shared.Extensions
Imports LumiSoft.Net
Imports LumiSoft.Net.TCP
Imports LumiSoft.Net.FTP
Imports LumiSoft.Net.FTP.Server

Public Class FtpServerSource
    Inherits StreamDataSource
    Implements IDisposable

#Region "Private consts and vars"
    Private Const HOST_PORT_DELIMITER = ":"
    ''' <summary>
    ''' Separator of the virtual paths that clients send; it is swapped for the platform directory
    ''' separator only when a path is mapped onto disk.
    ''' </summary>
    Private Const FtpPathSeparator As String = "/"
    Public Const DataSourceName As String = "FTP Server"
    '
    Private _config As FtpServerSourceSettings = Nothing
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the ftpSrv_* subs follow whatever server is
    ''' assigned here; Nothing means the source is closed, which is exactly what IsOpened tests.
    ''' </summary>
    Private WithEvents _ftp As FTP_Server
    ''' <summary>
    ''' Set once the first Dispose call has run, so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean
#End Region

    Public Sub New()
        '
        ' initialize configuration settings
        '
        _config = New FtpServerSourceSettings
    End Sub

    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return DataSourceName
        End Get
    End Property

    Public Overrides ReadOnly Property InterfaceDescription As String
        Get
            Return My.Resources.FTPServer
        End Get
    End Property
    ''' <summary>
    ''' Consumers never read a stream from this source; uploaded data reaches them only through
    ''' receive events.
    ''' </summary>
    Public Overrides ReadOnly Property DataStream As Stream
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' A new list is built on each call; it advertises receiving and appending, matching a Send
    ''' that does nothing and the APPE handler.
    ''' </summary>
    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {
                StreamDataSourceCaps.ReceiveData,
                StreamDataSourceCaps.CanAppend
            }
        End Get
    End Property
    ''' <summary>
    ''' Clearing _ftp makes IsOpened return False; the Closed event is raised even if no server was
    ''' running.
    ''' </summary>
    Public Overrides Sub Close()
        If _ftp IsNot Nothing Then
            _ftp.Dispose()
            _ftp = Nothing
        End If
        '
        ' raise the event
        '
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    ''' <summary>
    ''' The getter serializes the current settings to XML through FtpServerSourceSettings.ToString;
    ''' in the setter a null or empty value resets every setting to its default.
    ''' </summary>
    Public Overrides Property Configuration As String
        Get
            Return _config.ToString
        End Get
        Set(value As String)
            ' Parsing and restarting failures are both passed on to the caller; if parsing fails
            ' the previous settings stay in place.
            '
            ' deserialize configuration settings
            '
            _config = If(String.IsNullOrEmpty(value), New FtpServerSourceSettings, QuataRo.Shared.Extensions.Serializer.FromXml(Of FtpServerSourceSettings)(_config, value))
            '
            ' apply configuration
            '
            ApplyConfiguration()
        End Set
    End Property

    ''' <summary>
    ''' Binds to IPAddress.Any on the configured port and starts listening before the root folder is
    ''' checked, so the folder is guaranteed to exist only once Open returns.
    ''' </summary>
    Public Overrides Sub Open()
        '
        ' the port we are listening on
        '
        _ftp = New FTP_Server
        ' A one-element array (upper bound 0) holding the single binding filled in next.
        _ftp.Bindings = New IPBindInfo(0) {}
        _ftp.Bindings(0) = New IPBindInfo("localhost", BindInfoProtocol.TCP, System.Net.IPAddress.Any, _config.PortNumber)
        _ftp.Start()
        '
        ' ensure that folder exists
        '
        If Not Directory.Exists(_config.FolderName) Then
            ' CreateDirectory also creates any missing parent folders of the root.
            Directory.CreateDirectory(_config.FolderName)
        End If
        '
        ' log message
        '
        Logger.Debug("FTP Server opened at port {0} with root: {1}", _config.PortNumber.ToString, _config.FolderName)
        '
        ' raise the event
        '
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    ''' <summary>
    ''' Sending back to clients is not supported, which Capabilities reflects by not offering a send
    ''' capability.
    ''' </summary>
    Public Overrides Sub Send(DataToSend() As Byte)
        '
        ' do nothing
        '
    End Sub

    Public Overrides Function IsOpened() As Boolean
        Return _ftp IsNot Nothing
    End Function

    ''' <summary>
    ''' Only a running server is restarted; if closed, the new settings are simply read at the next
    ''' Open. Close runs first so the old listener releases its port before the new one binds.
    ''' </summary>
    Private Sub ApplyConfiguration()
        If IsOpened() Then
            '
            ' close datasource
            '
            Close()
            '
            ' re-open datasource
            '
            Open()
        End If
    End Sub
    '
    ' IDisposable
    '
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                '
                ' dispose managed objects
                '
                If _ftp IsNot Nothing Then
                    Try
                        ' Exceptions from tearing down the server are swallowed so Dispose always
                        ' finishes and sets the disposed flag.
                        _ftp.Dispose()
                    Catch
                    End Try
                    _ftp = Nothing
                End If
            End If
            '
            ' free unmanaged resources (unmanaged objects) and override finalizer
            ' set large fields to null
            '
            _config = Nothing
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        '
        ' do not change this code. put cleanup code in 'Dispose(disposing As Boolean)' method
        '
        Dispose(disposing:=True)
        ' Dispose has already released everything, so the finalizer does not need to run.
        GC.SuppressFinalize(Me)
    End Sub
    '
    ' helper functions
    '
    Private Sub ftpSrv_Disposed(sender As Object, e As EventArgs) Handles _ftp.Disposed
        Logger.Debug("FTP Server disposed")
    End Sub

    Private Sub ftpSrv_Started(sender As Object, e As EventArgs) Handles _ftp.Started
        Logger.Debug("FTP Server started")
    End Sub

    Private Sub ftpSrv_Stopped(sender As Object, e As EventArgs) Handles _ftp.Stopped
        Logger.Debug("FTP Server stopped")
    End Sub

    ''' <summary>
    ''' Handlers are attached to each session, so inside every Ftp_* handler the sender is that
    ''' session and is cast to FTP_Session to read or change its CurrentDir.
    ''' </summary>
    Private Sub ftpSrv_SessionCreated(sender As Object, e As TCP_ServerSessionEventArgs(Of FTP_Session)) Handles _ftp.SessionCreated
        Logger.Info($"FTP session initiated: {e.Session.RemoteEndPoint}")
        '
        ' wire handlers
        '
        AddHandler e.Session.Authenticate, AddressOf Ftp_Authenticate
        AddHandler e.Session.GetDirListing, AddressOf Ftp_List
        AddHandler e.Session.GetFile, AddressOf Ftp_GetFile
        AddHandler e.Session.Cdup, AddressOf Ftp_CdUp
        AddHandler e.Session.Stor, AddressOf Ftp_Stor
        AddHandler e.Session.Cwd, AddressOf Ftp_Cwd
        AddHandler e.Session.GetFileSize, AddressOf Ftp_GetFileSize
        ' Disonnected is the library's own event name and must be spelled this way.
        AddHandler e.Session.Disonnected, AddressOf Ftp_Disconnected
        AddHandler e.Session.Dele, AddressOf Ftp_Dele
        AddHandler e.Session.Rmd, AddressOf Ftp_Rmd
        AddHandler e.Session.Mkd, AddressOf Ftp_Mkd
        AddHandler e.Session.Appe, AddressOf Ftp_Appe
        AddHandler e.Session.Rnto, AddressOf Ftp_Rnto
    End Sub

    ''' <summary>
    ''' An exact, case-sensitive match of user and password against the settings; with the defaults,
    ''' user "anonymous" with an empty password is accepted.
    ''' </summary>
    Private Sub Ftp_Authenticate(sender As Object, e As FTP_e_Authenticate)
        '
        ' For ex DB, IMAP, LDAP, RADIUS, POP3 ...
        '
        If e.User = _config.Login AndAlso
        e.Password = _config.Password Then
            e.IsAuthenticated = True
            Logger.Info($"User authenticated: {e.User}")
        Else
            e.IsAuthenticated = False
            Logger.Error("User authentication failed: {0}", e.User)
        End If
    End Sub

    Private Sub Ftp_List(ByVal sender As Object, ByVal e As FTP_e_GetDirListing)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        ' A blank path lists the session's current directory. CombineFullPath maps any path that
        ' would leave the root back onto the root itself, so such a request lists the root.
        Dim ftpDirName As String = CType(If(e.Path.IsNullOrWhitespace, session.CurrentDir, e.Path), String)
        Dim dirName As String
        Dim folders, files As IEnumerable(Of FTP_ListItem)
        '
        ' log
        '
        Logger.Debug("Directory list request: {0}", ftpDirName)
        '
        ' convert to full file path
        '
        dirName = CombineFullPath(ftpDirName)
        '
        ' log
        '
        Logger.Debug("Full path: {0}", dirName)
        '
        ' create list
        '
        folders = Directory.GetDirectories(dirName, "*").Select(Function(x) New FTP_ListItem(Path.GetFileName(x), 1, New DirectoryInfo(x).CreationTime, True))
        ' Folders come first, each shown with size 1 and its creation time; the Select is lazy and
        ' runs when AddRange enumerates it.
        e.Items.AddRange(folders)
        '
        ' create list
        '
        files = Directory.GetFiles(dirName, "*").Select(Function(x) New FTP_ListItem(Path.GetFileName(x), New FileInfo(x).Length, New FileInfo(x).CreationTime, False))
        e.Items.AddRange(files)
    End Sub

    ''' <summary>
    ''' GetFtpFullFileNamePath throws for names outside the root, and OpenRead throws for missing
    ''' files; neither is caught here. The opened stream is handed to the library to send.
    ''' </summary>
    Private Sub Ftp_GetFile(sender As Object, e As FTP_e_GetFile)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Dim fullFileName As String = GetFtpFullFileNamePath(session.CurrentDir, e.FileName)
        '
        ' log
        '
        Logger.Debug("File request: {0}", e.FileName)
        Logger.Debug("File full path: {0}", fullFileName)
        '
        ' create stream so file can be read
        '
        e.FileStream = File.OpenRead(fullFileName)
    End Sub

    ''' <summary>
    ''' Moves the session one level up, e.g. "/in/sub" to "/in" or "/in" to "/". At "/",
    ''' CombineFtpPath throws, and that, a missing folder or a folder outside the root all give a
    ''' 500 reply.
    ''' </summary>
    Private Sub Ftp_CdUp(sender As Object, e As FTP_e_Cdup)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        '
        ' log
        '
        Logger.Debug("CDUP: {0}", session.CurrentDir)
        Try
            Dim newFtpPath As String = CombineFtpPath(session.CurrentDir, "..")
            '
            ' path exists? remember that they are virtual paths...
            '
            If Directory.Exists(CombineFullPath(newFtpPath)) AndAlso
                CombineFullPath(newFtpPath).StartsWith(_config.FolderName) Then
                session.CurrentDir = newFtpPath
                e.Response = New FTP_t_ReplyLine(0) {}
                e.Response(0) = New FTP_t_ReplyLine(250, "CDUP complete", True)
            Else
                Throw New InvalidDataException
            End If
        Catch
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(500, "CDUP failed", True)
        End Try
    End Sub

    ''' <summary>
    ''' Renames a file, replying 553 instead of overwriting when the target already exists; any
    ''' other failure, including an invalid path, gives a 500 reply.
    ''' </summary>
    Private Sub Ftp_Rnto(sender As Object, e As FTP_e_Rnto)
        Logger.Debug("Move file {0} to {1}", e.SourcePath, e.TargetPath)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Try
            ' Both names are resolved from the session's current directory.
            Dim sourceFilePath As String = GetFtpFullFileNamePath(session.CurrentDir, e.SourcePath)
            Dim targetFilePath As String = GetFtpFullFileNamePath(session.CurrentDir, e.TargetPath)
            '
            ' log
            '
            Logger.Debug("Source: {0}", sourceFilePath)
            Logger.Debug("Destination: {0}", targetFilePath)
            '
            ' do we have target file? 
            '
            If System.IO.File.Exists(targetFilePath) Then
                e.Response = New FTP_t_ReplyLine(0) {}
                e.Response(0) = New FTP_t_ReplyLine(553, "File Already Exists", True)
            Else
                System.IO.File.Move(sourceFilePath, targetFilePath)
                e.Response = New FTP_t_ReplyLine(0) {}
                e.Response(0) = New FTP_t_ReplyLine(250, "Rnto command successful", True)
            End If
        Catch ex As Exception
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(500, "Rnto failed", True)
        End Try
    End Sub

    ''' <summary>
    ''' In both branches every DataWrite raised by the stream handed to the library goes to
    ''' Ftp_FileWrite and so reaches OnReceiveData. FileMode.Create replaces any existing file of
    ''' the same name.
    ''' </summary>
    Private Sub Ftp_Stor(sender As Object, e As FTP_e_Stor)
        If Not _config.DontStoreLocal Then
            Dim session As FTP_Session = CType(sender, FTP_Session)
            Dim fullFileName As String = GetFtpFullFileNamePath(session.CurrentDir, e.FileName)
            Dim fileStream As InterceptedFileStream
            '
            ' log
            '
            Logger.Debug("FTP path: {0}", session.CurrentDir)
            Logger.Debug("Root path: {0}", _config.FolderName)
            Logger.Debug("File write request: {0}", e.FileName)
            Logger.Debug("Full file path: {0}", fullFileName)
            '
            ' no, continue processing
            '
            fileStream = New InterceptedFileStream(fullFileName, FileMode.Create)
            AddHandler fileStream.DataWrite, AddressOf Ftp_FileWrite
            e.FileStream = fileStream
        Else
            Dim fileStream As InterceptedStream
            '
            ' no save to disk
            '
            fileStream = New InterceptedStream
            AddHandler fileStream.DataWrite, AddressOf Ftp_FileWrite
            e.FileStream = fileStream
        End If
    End Sub

    ''' <summary>
    ''' Example: CurrentDir "/in" with DirName "sub" gives "/in/sub", and "/out" is taken as
    ''' absolute. The change is accepted only if the folder exists on disk and the combined virtual
    ''' path has no "..". A bare ".." goes through the parent branch of CombineFtpPath first, so it
    ''' is handled like CDUP.
    ''' </summary>
    Private Sub Ftp_Cwd(sender As Object, e As FTP_e_Cwd)
        Logger.Debug("cwd: {0}", e.DirName)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Try
            Dim newFtpPath As String = CombineFtpPath(session.CurrentDir, e.DirName)
            '
            ' path exists? remember that they are virtual paths...
            '
            If Directory.Exists(CombineFullPath(newFtpPath)) AndAlso Not newFtpPath.Contains("..") Then
                session.CurrentDir = newFtpPath
                e.Response = New FTP_t_ReplyLine(0) {}
                e.Response(0) = New FTP_t_ReplyLine(250, "CWD command successful", True)
            Else
                Throw New InvalidDataException
            End If
        Catch
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(500, "CWD failed", True)
        End Try
    End Sub

    ''' <summary>
    ''' Errors are not caught here: an invalid path or a missing file makes the lookup throw.
    ''' </summary>
    Private Sub Ftp_GetFileSize(sender As Object, e As FTP_e_GetFileSize)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Dim fullFileName As String
        '
        ' log
        '
        fullFileName = GetFtpFullFileNamePath(session.CurrentDir, e.FileName)
        e.FileSize = New FileInfo(fullFileName).Length
    End Sub

    Private Sub Ftp_Disconnected(sender As Object, e As EventArgs)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        '
        ' log
        '
        Logger.Info($"Client disconnected: {session.RemoteEndPoint}")
    End Sub

    ''' <summary>
    ''' The exception message is sent to the client in the 500 reply. File.Delete does not throw for
    ''' a file that does not exist, so that case still gets 250.
    ''' </summary>
    Private Sub Ftp_Dele(sender As Object, e As FTP_e_Dele)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Dim fullFileName As String = GetFtpFullFileNamePath(session.CurrentDir, e.FileName)
        Logger.Debug($"Delete file: {fullFileName}")
        Try
            System.IO.File.Delete(fullFileName)
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(250, "File deleted", True)
        Catch ex As Exception
            Logger.Error($"Delete file error: {ex}")
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(500, $"{ex.Message}", True)
        End Try
    End Sub

    ''' <summary>
    ''' Passing True deletes the folder together with all of its files and subfolders.
    ''' </summary>
    Private Sub Ftp_Rmd(sender As Object, e As FTP_e_Rmd)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Dim fullFileName As String = GetFtpFullFileNamePath(session.CurrentDir, e.DirName)
        Logger.Debug($"Delete directory: {fullFileName}")
        Try
            System.IO.Directory.Delete(fullFileName, True)
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(250, "Directory deleted", True)
        Catch ex As Exception
            Logger.Error($"Delete directory error: {ex}")
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(500, $"{ex.Message}", True)
        End Try
    End Sub

    ''' <summary>
    ''' CreateDirectory succeeds when the folder already exists, so that case also gets the 257
    ''' reply.
    ''' </summary>
    Private Sub Ftp_Mkd(sender As Object, e As FTP_e_Mkd)
        '
        ' session
        '
        Dim session As FTP_Session = CType(sender, FTP_Session)
        Dim fullDirName As String = GetFtpFullFileNamePath(session.CurrentDir, e.DirName)
        Try
            Directory.CreateDirectory(fullDirName)
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(257, "MKD complete", True)
        Catch ex As Exception
            e.Response = New FTP_t_ReplyLine(0) {}
            e.Response(0) = New FTP_t_ReplyLine(500, "MKD failed", True)
        End Try
    End Sub

    ''' <summary>
    ''' FileMode.Append creates the file if it is missing, otherwise writes after its current end;
    ''' the no-local-storage branch matches Ftp_Stor.
    ''' </summary>
    Private Sub Ftp_Appe(ByVal sender As Object, ByVal e As FTP_e_Appe)
        Dim session As FTP_Session = CType(sender, FTP_Session)
        If Not _config.DontStoreLocal Then
            Dim fullFileName As String = GetFtpFullFileNamePath(session.CurrentDir, e.FileName)
            Dim fileStream As InterceptedFileStream
            '
            ' log
            '
            Logger.Debug("File append request: {0}", e.FileName)
            Logger.Debug("File to be appended: {0}", fullFileName)
            '
            ' no, continue processing
            '
            fileStream = New InterceptedFileStream(fullFileName, FileMode.Append)
            AddHandler fileStream.DataWrite, AddressOf Ftp_FileWrite
            e.FileStream = fileStream
        Else
            Dim fileStream As InterceptedStream
            '
            ' no save to disk
            '
            fileStream = New InterceptedStream
            AddHandler fileStream.DataWrite, AddressOf Ftp_FileWrite
            e.FileStream = fileStream
        End If
    End Sub

    ''' <summary>
    ''' One leading slash is removed because Path.Combine would otherwise treat the path as rooted
    ''' and drop the root folder. Example: root "C:\Data" and "/in/a" give "C:\Data\in\a", while
    ''' "/in/.." contains "\.." and falls back to "C:\Data". Any path that leaves the root also
    ''' falls back to the root rather than failing.
    ''' </summary>
    Private Function CombineFullPath(FtpPath As String) As String
        If FtpPath.StartsWith(FtpPathSeparator) Then
            FtpPath = FtpPath.Substring(1)
        End If
        '
        ' full path
        '
        Dim fullPath As String = System.IO.Path.Combine(_config.FolderName, FtpPath.Replace(FtpPathSeparator, System.IO.Path.DirectorySeparatorChar))
        '
        ' hack attempt
        '
        If fullPath.Contains("\..") Then
            Return _config.FolderName
        End If
        '
        ' hack attempt
        '
        If Not fullPath.StartsWith(_config.FolderName) OrElse Not IsWithinRoot(fullPath) Then
            Return _config.FolderName
        End If
        '
        ' return the fullpath
        '
        Return fullPath
    End Function

    ''' <summary>
    ''' The folder part is mapped with CombineFullPath and the name is cleaned with GetNormalizePath
    ''' before both are joined. A final IsWithinRoot check throws a plain "Invalid path." exception,
    ''' which the handlers above turn into 500 replies or let propagate.
    ''' </summary>
    Public Function GetFtpFullFileNamePath(FtpPath As String, FileName As String) As String
        Dim fullPath As String = System.IO.Path.Combine(CombineFullPath(FtpPath), GetNormalizePath(FileName))
        If Not IsWithinRoot(fullPath) Then
            Throw New Exception("Invalid path.")
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Both paths go through GetFullPath, which resolves ".." parts and makes relative paths
    ''' absolute against the current directory. The candidate passes if it equals the root, ignoring
    ''' trailing separators, or starts with the root plus a separator, so root "C:\Data" rejects
    ''' "C:\Data2". The ordinal comparison is case-sensitive.
    ''' </summary>
    Private Function IsWithinRoot(fullPath As String) As Boolean
        Dim separator As Char = System.IO.Path.DirectorySeparatorChar
        ' An empty folder setting means the root is the process's current directory.
        Dim root As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(_config.FolderName), ".", _config.FolderName))
        Dim candidate As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(fullPath), ".", fullPath))
        If candidate.TrimEnd(separator).Equals(root.TrimEnd(separator), StringComparison.Ordinal) Then
            Return True
        End If
        If Not root.EndsWith(separator) Then
            root &= separator
        End If
        Return candidate.StartsWith(root, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Example: "../x//y.txt" loses "../" and becomes "x//y.txt", then "x\\y.txt", then "x\y.txt".
    ''' The output never starts with a backslash, so joining it with a folder never discards that
    ''' folder.
    ''' </summary>
    Private Function GetNormalizePath(filePath As String) As String
        filePath = filePath.Replace("../", String.Empty).Replace(FtpPathSeparator, "\")
        '
        ' Make sure the path does not start with \
        '
        Do While filePath.StartsWith("\")
            filePath = filePath.Substring(1)
        Loop
        '
        ' remove any double backslash
        '
        Do While filePath.Contains("\\")
            filePath = filePath.Replace("\\", "\")
        Loop
        ' Characters that are not allowed in names or paths on this platform become "_". Any
        ' exception raised during cleaning is rethrown as the same "Invalid path." exception that
        ' GetFtpFullFileNamePath uses.
        Try
            For Each invalidChar In System.IO.Path.GetInvalidFileNameChars
                If invalidChar <> System.IO.Path.DirectorySeparatorChar Then
                    filePath = filePath.Replace(invalidChar, "_")
                End If
            Next

            For Each invalidChar In System.IO.Path.GetInvalidPathChars
                filePath = filePath.Replace(invalidChar, "_")
            Next

            System.IO.Path.GetFileName(filePath)
        Catch ex As Exception 'not a file path, contains illegal chars...
            Throw New Exception("Invalid path.")
        End Try

        Return filePath
    End Function

    ''' <summary>
    ''' Works on virtual paths only, without touching the disk. For "..", one trailing slash is
    ''' dropped and the text up to the last slash is kept: "/a/b/" gives "/a" and "/a" gives "/". An
    ''' empty path, "/" or a path with no slash has no parent and throws InvalidDataException.
    ''' </summary>
    Private Shared Function CombineFtpPath(FtpPath1 As String, FtpPath2 As String) As String
        If FtpPath2 = ".." Then
            If FtpPath1.EndsWith(FtpPathSeparator) Then
                FtpPath1 = FtpPath1.Substring(0, FtpPath1.Length - 1)
            End If
            If FtpPath1.IsNullOrWhitespace OrElse FtpPath1 = FtpPathSeparator OrElse Not FtpPath1.Contains(FtpPathSeparator) Then
                Throw New InvalidDataException
            End If
            Dim path As String = FtpPath1.Substring(0, FtpPath1.LastIndexOf(FtpPathSeparator, StringComparison.Ordinal))
            If path.IsNullOrWhitespace Then path = FtpPathSeparator
            Return path
        End If
        '
        ' absolute path
        '
        If FtpPath2.StartsWith(FtpPathSeparator) Then
            ' A second path that starts with "/" replaces the current one entirely.
            Return FtpPath2
        End If
        '
        ' relative path
        '
        If FtpPath1.EndsWith(FtpPathSeparator) AndAlso FtpPath2.StartsWith(FtpPathSeparator) Then
            Return FtpPath1 & FtpPath2.Substring(1)
        ElseIf Not FtpPath1.EndsWith(FtpPathSeparator) AndAlso
                Not FtpPath2.StartsWith(FtpPathSeparator) Then
            ' Joins with exactly one separator: "/a" plus "b" and "/a/" plus "b" both give "/a/b".
            Return FtpPath1 & "/" & FtpPath2
        End If
        '
        ' Normal concat 
        '
        Return FtpPath1 & FtpPath2
    End Function
    '
    ' helper functions
    '
    Private Sub Ftp_FileWrite(data As Byte(), offset As Integer, count As Integer)
        ' When fewer bytes were written than the buffer holds, the written part is copied into an
        ' exactly sized array, e.g. count 100 from an 8192-byte buffer gives a 100-byte array.
        ' When count equals the buffer length, the buffer itself is passed on.
        Dim buffer As Byte() = data
        '
        ' did we receive less data than is available in the array, then resize it
        '
        If count < data.Length Then
            buffer = New Byte(count - 1) {}
            Array.Copy(data, offset, buffer, 0, count)
        End If
        '
        ' invoke data receive event
        '
        OnReceiveData(Me, New DataSourceReceiveEventArgs(buffer))
    End Sub

    ''' <summary>
    ''' The settings type is fixed, so callers can use it to deserialize or edit the XML exchanged
    ''' through Configuration.
    ''' </summary>
    Private _ConfigurationType As Type = GetType(FtpServerSourceSettings)

    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return _ConfigurationType
        End Get
    End Property

End Class

''' <summary>
''' Holds the values that Configuration round-trips as XML through ToString and the Serializer;
''' every property has a default, so an empty configuration string still gives a usable server.
''' </summary>
<Serializable()>
Public Class FtpServerSourceSettings
    Property PortNumber As Integer = 21
    ''' <summary>
    ''' The default root is a "CDR" folder under the user's Documents folder, created by Open if it
    ''' is missing.
    ''' </summary>
    Property FolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "CDR")
    Property Login As String = "anonymous"
    Property Password As String = String.Empty
    Property FileMask As String = "*"
    ''' <summary>
    ''' When True, uploads and appends are only forwarded as receive events and are never written to
    ''' the root folder.
    ''' </summary>
    Property DontStoreLocal As Boolean = False
    '
    ' ctors
    '
    Public Sub New()
    End Sub
    '
    ' methods
    '
    Public Overrides Function ToString() As String
        Return QuataRo.Shared.Extensions.Serializer.ToXml(Of FtpServerSourceSettings)(Me)
    End Function
End Class
