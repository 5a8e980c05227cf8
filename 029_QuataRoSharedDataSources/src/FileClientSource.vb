' Polls a folder on a one-shot timer and delivers the contents of new or changed files as received
' data, acting as a listen-only stream source. Open arms the timer. Each callback stops it, scans
' the files matching the mask oldest first, and re-arms it for RefreshInterval in its Finally
' block. Close or a reconfiguration replaces tmrScanner, and the scan compares that reference to
' stop early. Progress lives in the settings object: LastDate filters files by write time,
' FilesInfoCatalog keeps per-file byte offsets, and both are pushed out through
' OnSaveConfiguration.
Imports System.IO
Imports System.Threading
Imports QuataRo.Shared.Extensions

Public Class FileClientSource
    Inherits StreamDataSource
    Implements IDisposable

    Public Const DataSourceName As String = "File"

    Private _configuration As FileClientSourceSettings = Nothing
    ''' <summary>
    ''' Nothing while closed. IsOpened and the scan loop both rely on its identity, so each Open
    ''' creates a new instance rather than reusing one.
    ''' </summary>
    Private tmrScanner As Timer
    ''' <summary>
    ''' Serializes whole scans so two callbacks never read or update the settings at the same time.
    ''' </summary>
    Private ReadOnly scanLock As New Object()

    Public Sub New()
        _configuration = New FileClientSourceSettings()

    End Sub

    Public Overrides Property Configuration As String
        Get
            Return _configuration.ToString
        End Get
        Set(value As String)
            ' Any exception reaches the caller. If parsing fails, the previous settings stay.
            _configuration = If(Not String.IsNullOrEmpty(value), Serializer.FromXml(Of FileClientSourceSettings)(_configuration, value), New FileClientSourceSettings())
            ' Restarts a running scanner so the new settings take effect; a stopped source stays
            ' stopped.
            ApplyConfiguration()
        End Set
    End Property

    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return DataSourceName
        End Get
    End Property

    Public Overrides ReadOnly Property InterfaceDescription As String
        Get
            Return My.Resources.FolderFile
        End Get
    End Property

    Public Overrides ReadOnly Property DataStream As Stream
        Get
            ' No stream is exposed; data arrives only through OnReceiveData events raised by the
            ' scan.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.ReceiveData, StreamDataSourceCaps.ListenOnly}
        End Get
    End Property

    Public Overrides Sub Close()
        If (tmrScanner IsNot Nothing) Then
            ' Disposing and clearing the timer makes IsOpened false and signals a scan in progress
            ' to stop. The Closed event is raised even if the source was never opened.
            tmrScanner.Dispose()
            tmrScanner = Nothing
        End If
        MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    Public Overrides Sub Open()
        tmrScanner = New Timer(AddressOf Timer_Elapsed)
        ' Fires once after 1 ms with no period. Timer_Elapsed re-arms it itself, so a slow scan
        ' never overlaps the next one.
        tmrScanner.Change(1, Timeout.Infinite)
        Logger.Info($"File/Folder scanner opened with update interval: {_configuration.RefreshInterval}")
        MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Public Overrides Sub Send(DataToSend() As Byte)
    End Sub

    Public Overrides Function IsOpened() As Boolean
        Return (tmrScanner IsNot Nothing)
    End Function


#Region "Private Methods"
    Private Sub ApplyConfiguration()
        If (IsOpened()) Then
            Close()
            Open()
        End If
    End Sub

    Private Sub Timer_Elapsed(state As Object)
        ' The local copy lets the callback detect that Close or Open swapped the timer while it
        ' runs.
        Dim tmr As Timer = tmrScanner
        If (tmr Is Nothing) Then Return
        Try
            ' Stopping first keeps further callbacks from starting during a long scan. If Close
            ' disposed the timer in the meantime, this callback ends.
            tmr.Change(Timeout.Infinite, Timeout.Infinite)
        Catch ex As ObjectDisposedException
            Return
        End Try
        SyncLock scanLock
        Dim currentLastDate As Date = _configuration.LastDate
        ' Starts at Date's default value and only rises, collecting the newest write time among
        ' the files delivered in this scan.
        Dim newLastDate As Date


        Try

            MyBase.OnMessage(Me, New DataSourceMessageEventArgs($"Scan start, SavePositions: {_configuration.SavePositions},File positions: {_configuration.FilesInfoCatalog.Count} LastDate={_configuration.LastDate}"))
            ' Sorted by last write time ascending, so files are delivered in the order they were
            ' written.
            Dim lstFiles = Directory.GetFiles(_configuration.FolderName, _configuration.FileMask, If(_configuration.ScanSubfolders, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)).OrderBy(Function(x) New FileInfo(x).LastWriteTime)
            For Each sFilename In lstFiles
                ' Close or a reopen replaces tmrScanner, which stops the scan between files.
                If (tmrScanner IsNot tmr) Then
                    Exit For
                End If
                If (_configuration.CarriageOn) Then
                    Dim carriageFileInfo As New FileInfo(sFilename)
                    Dim LastWriteTime As DateTime = File.GetLastWriteTime(carriageFileInfo.FullName)
                    ' Appends a carriage return to each file changed since the last scan, then
                    ' restores its write time so the append does not itself make the file look
                    ' newer.
                    If (LastWriteTime > currentLastDate) Then
                        Using myfile As New StreamWriter(carriageFileInfo.FullName, True)
                            myfile.Write(vbCr)
                        End Using
                        File.SetLastWriteTime(carriageFileInfo.FullName, LastWriteTime)
                    End If
                End If
                Dim fileItem = New FileInfo(sFilename)
                Dim isParsed As Boolean = False
                Dim parsedData() As Byte = {}
                If _configuration.SavePositions Then
                    If (_configuration.FilesInfoCatalog.ContainsKey(fileItem.FullName)) Then
                        Dim savedInfo As ParserFileInfo = _configuration.FilesInfoCatalog(fileItem.FullName)
                        ' Only a size change triggers a read; a file rewritten to the same length
                        ' is skipped.
                        If (savedInfo.FileSize <> fileItem.Length) Then
                            Try
                                _configuration.FilesInfoCatalog.Remove(fileItem.FullName)
                                ' FileShare.ReadWrite lets another process keep the file open for
                                ' writing while it is read.
                                Using fs = File.Open(fileItem.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                    ' A grown file is read from the saved offset; a shrunk one
                                    ' keeps position 0 and is read whole. For example, with a
                                    ' saved size of 1000, a current length of 1500 yields 500
                                    ' bytes, while a current length of 400 yields all 400.
                                    If (fs.Length >= savedInfo.FileSize) Then
                                        fs.Seek(savedInfo.FileSize, SeekOrigin.Begin)
                                    End If
                                    Dim parsedFile(CInt(fs.Length - fs.Position) - 1) As Byte
                                    fs.Read(parsedFile, 0, parsedFile.Length)
                                    parsedData = parsedFile
                                    isParsed = True
                                    ' The new offset is the position after the read, which is the
                                    ' length seen at that moment. If the read throws after the
                                    ' Remove, the file has no entry and a later scan handles it as
                                    ' unseen.
                                    _configuration.FilesInfoCatalog.Add(fileItem.FullName, New ParserFileInfo With {.Filename = fileItem.FullName, .FileSize = fs.Position, .LastDate = fileItem.LastAccessTime})
                                End Using
                            Catch ex As Exception
                                MyBase.OnError(Me, New DataSourceMessageEventArgs(ex.Message))
                            End Try

                        End If
                    ElseIf fileItem.LastWriteTime > _configuration.LastDate Then
                        Try
                            ' An unseen file counts only when written after LastDate; it is read
                            ' whole and its current length becomes its offset.
                            parsedData = File.ReadAllBytes(fileItem.FullName)
                            isParsed = True
                            _configuration.FilesInfoCatalog.Add(fileItem.FullName, New ParserFileInfo With {.Filename = fileItem.FullName, .FileSize = fileItem.Length, .LastDate = fileItem.LastAccessTime})
                        Catch ex As Exception
                            MyBase.OnError(Me, New DataSourceMessageEventArgs(ex.Message))
                        End Try
                    End If
                ElseIf (fileItem.LastWriteTime > _configuration.LastDate Or _configuration.DeleteFile) Then
                    ' Without saved positions, a file is re-read whole each time it is newer than
                    ' LastDate. With DeleteFile, every matching file is read and then removed,
                    ' whatever its date.
                    Try
                        Logger.Debug(fileItem.FullName)
                        parsedData = File.ReadAllBytes(fileItem.FullName)
                        If (_configuration.DeleteFile) Then
                            MyBase.OnMessage(Me, New DataSourceMessageEventArgs($"Delete file: {fileItem.FullName}"))
                            File.Delete(fileItem.FullName)
                        End If
                        isParsed = True
                    Catch ex As Exception
                        MyBase.OnError(Me, New DataSourceMessageEventArgs(ex.Message))
                    End Try
                End If
                If (isParsed) Then
                    If (_configuration.StreamFileInfo) Then
                        ' Header line with the file's UTC write time and name, sent ahead of the
                        ' file's bytes.
                        Dim sText As String = $"##{fileItem.LastWriteTimeUtc:yyyyMMdd HH:mm:ss}, {fileItem.Name}" & vbNewLine
                        MyBase.OnReceiveData(Me, New DataSourceReceiveEventArgs(sText, Nothing))
                    End If

                    'Отправка данных. Отправляем часами по 64K!
                    For i = 0 To parsedData.Length - 1 Step 64000
                        ' Chunks are 64000 bytes, so 150000 bytes go out as 64000, 64000 and
                        ' 22000. An empty file sends no chunk but still counts as processed.
                        Dim nLen As Integer = If((parsedData.Length - i) < 64000, parsedData.Length - i, 64000)
                        Dim nData(nLen - 1) As Byte
                        Array.Copy(parsedData, i, nData, 0, nLen)
                        MyBase.OnReceiveData(Me, New DataSourceReceiveEventArgs(nData))
                        ' Stops delivery mid-file if the source was closed or reopened.
                        If (tmrScanner IsNot tmr) Then Exit For
                    Next

                    If (newLastDate < fileItem.LastWriteTime) Then newLastDate = fileItem.LastWriteTime

                    MyBase.OnMessage(Me, New DataSourceMessageEventArgs($"File {fileItem.FullName} processed, LastDate={fileItem.LastWriteTime}"))
                    ' Saves after each file so the updated catalog survives even if the scan stops
                    ' later.
                    MyBase.OnSaveConfiguration(Me, New EventArgs())
                End If

            Next
            ' LastDate only moves forward and is written once per scan, so every file in this scan
            ' is compared against the value from its start.
            If (newLastDate > currentLastDate) Then currentLastDate = newLastDate
            MyBase.OnMessage(Me, New DataSourceMessageEventArgs($"All files processed, LastDate={currentLastDate}, Next scan after {_configuration.RefreshInterval}."))
            _configuration.LastDate = currentLastDate
            MyBase.OnSaveConfiguration(Me, New EventArgs())
        Catch ex As Exception
            MyBase.OnError(Me, New DataSourceMessageEventArgs($"{ex.Message}"))
        Finally
            Try
                ' Re-arms only the timer this callback owns; after Close or a reopen, the new
                ' timer schedules itself. A RefreshInterval beyond Integer milliseconds throws
                ' here, is reported, and leaves the timer stopped.
                If (tmr Is tmrScanner) Then tmr.Change(CInt(_configuration.RefreshInterval.TotalMilliseconds), Timeout.Infinite)
            Catch ex As Exception
                MyBase.OnError(Me, New DataSourceMessageEventArgs($"{ex.Message}"))
            End Try

        End Try
        End SyncLock
    End Sub


#End Region


    ' Для определения избыточных вызовов
    Private disposedValue As Boolean

    ''' <summary>
    ''' Disposes the timer without raising the Closed event that Close raises, and drops the
    ''' settings. Later calls only set the flag again.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If (tmrScanner IsNot Nothing) Then
                    Try
                        tmrScanner.Dispose()
                    Catch
                    End Try
                    tmrScanner = Nothing
                End If
            End If

            _configuration = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Основной код Visual Basic, добавленный для правильной реализации модели высвобождаемого класса.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Не изменяйте этот код. Поместите код очистки выше, в метод Dispose(disposing As Boolean).
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Private _ConfigurationType As Type = GetType(FileClientSourceSettings)
    ''' <summary>
    ''' Tells hosts which settings type the Configuration XML maps to.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return _ConfigurationType
        End Get
    End Property
End Class
