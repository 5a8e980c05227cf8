' Restores data from an archive file into the database. Start unpacks the archive into a temporary
' directory and walks its files. For archive.csv and calls.csv it turns each CSV row into a clone
' of the ab_archive_addcall stored-procedure command and adds it to the _preparedCommands queue,
' which eight background InsertCallWorker threads, each on its own connection, drain in parallel.
' For IPv4Traffic.csv it builds typed rows and writes them to the IPv4Traffic table with
' SqlBulkCopy. Setting the queue to Nothing stops the workers; each one decrements _liveWorkers
' and signals its AutoResetEvent on exit, and Complete is raised once at the end.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Archive
Imports QuataRo.Shared.Archive.Interfaces
Imports System.IO
Imports System.Threading

''' <summary>
''' Callers set ConnectionString and Filename, subscribe to the events, then call Start, which runs
''' synchronously and raises every event on the calling thread; the worker threads raise none.
''' </summary>
Public Class DataRestore
    ''' <summary>
    ''' Raised once from Start's Finally block; on success Message is the formatted Done resource,
    ''' otherwise it is the error text.
    ''' </summary>
    Public Event Complete(IsSuccess As Boolean, Message As String)
    ''' <summary>
    ''' For call files the two values are the stream length and position in bytes, not record
    ''' counts; for the traffic file TotalRecords is 0 and Complete is the current record index.
    ''' </summary>
    Public Event Progress(TotalRecords As Integer, Complete As Integer)
    Public Event StatusChange(Message As String)
    Public Property ConnectionString As String
    ''' <summary>
    ''' When True, a CSV ID column is not copied into the stored-procedure parameter for call files,
    ''' and each traffic row gets a new Guid as its ID.
    ''' </summary>
    Public Property RestoreIgnoreIdentity As Boolean
    Public Property Filename As String

    ''' <summary>
    ''' When greater than 0, replaces the archived PBXID of every restored row that has a PBXID
    ''' column; 0 or a negative value keeps the archived one.
    ''' </summary>
    Public Property RestorePBXID As Integer = 0

#Region "Variables"
    ''' <summary>
    ''' Work queue shared by Start, which adds to it, and the workers, which take from it, guarded
    ''' by SyncLock on the list itself; Nothing tells the workers to exit.
    ''' </summary>
    Private _preparedCommands As List(Of SqlCommand)
    ''' <summary>
    ''' Exit events of the current worker group, which Start waits on with WaitHandle.WaitAll.
    ''' </summary>
    Private _runningWorkers As List(Of AutoResetEvent)
    ''' <summary>
    ''' Count of successfully executed insert commands, incremented with Interlocked by the workers
    ''' and shown by Start in the status text.
    ''' </summary>
    Private _parsedRecords As Integer
    ''' <summary>
    ''' Counts the insert workers of the current group that have not exited yet.
    ''' </summary>
    Private _liveWorkers As Integer
#End Region

    ''' <summary>
    ''' Opens its own connection, then repeatedly takes the head of the queue under the lock and
    ''' executes it, sleeping 1 ms when the queue is empty; it stops only when _preparedCommands
    ''' becomes Nothing.
    ''' </summary>
    Private Sub InsertCallWorker()
        ' Created before the Try so it is still signaled if opening the connection fails.
        Dim m_are As New AutoResetEvent(False)
        Try
            ' Locked because all eight workers of a group add to the same list at the same time.
            SyncLock _runningWorkers
                _runningWorkers.Add(m_are)
            End SyncLock
            Using m_conn As New SqlConnection(ConnectionString)
                m_conn.Open()
                Dim m_cmd As SqlCommand = Nothing
                While _preparedCommands IsNot Nothing
                    SyncLock _preparedCommands
                        If _preparedCommands.Count > 0 Then
                            m_cmd = _preparedCommands.Item(0)
                            _preparedCommands.RemoveAt(0)
                        End If
                    End SyncLock
                    ' m_cmd stays Nothing when the queue was empty, which selects the sleep
                    ' branch.
                    If m_cmd IsNot Nothing Then
                        ' The clone was built against Start's connection; rebinding it to this
                        ' worker's connection lets the eight workers insert in parallel.
                        m_cmd.Connection = m_conn
                        Try
                            ' A failed insert is swallowed and not counted, so _parsedRecords can
                            ' end below the number of CSV rows.
                            m_cmd.ExecuteNonQuery()
                            Threading.Interlocked.Increment(_parsedRecords)
                        Catch
                        End Try
                        ' The worker owns the command once it has removed it from the queue, so it
                        ' disposes it here.
                        m_cmd.Dispose()
                    Else
                        Threading.Thread.Sleep(1)
                    End If
                    ' Reset so the next pass does not run the same command again when the queue is
                    ' empty.
                    m_cmd = Nothing
                End While
            End Using
        Catch
        End Try
        ' Reached on both normal and failed exits, which lets Start see that no worker is left to
        ' drain the queue.
        Threading.Interlocked.Decrement(_liveWorkers)
        m_are.Set()
    End Sub

    ''' <summary>
    ''' m_canceled and m_errorText decide which Complete event is raised; params maps each
    ''' lower-cased parameter name to its index in the derived command.
    ''' </summary>
    Public Sub Start()
        RaiseEvent StatusChange(My.Resources.Info.ArchiveReadingFromDatabase)
        Dim m_canceled As Boolean = False
        Dim m_errorText As String = ""
        Dim params As New Dictionary(Of String, Integer) 'Коллекция параметров для ускорения мепинга
        Dim m_csvValue As String
        Dim m_unpackPath As String = Nothing
        _runningWorkers = New List(Of AutoResetEvent)
        _parsedRecords = 0

        Try
            Using conn As New SqlConnection(ConnectionString)
                conn.Open()
                Using m_unpacker As IUnpacker = UnpackerFactory.GetUnpacker(Enums.ArchiveType.TariscopeArch)
                    ' GetTempFileName creates an empty file; deleting it and creating a directory
                    ' with the same name gives a unique folder for the unpacked archive.
                    m_unpackPath = IO.Path.GetTempFileName
                    If IO.File.Exists(m_unpackPath) Then IO.File.Delete(m_unpackPath)
                    If Not IO.Directory.Exists(m_unpackPath) Then IO.Directory.CreateDirectory(m_unpackPath)
                    m_unpacker.Unpack(Filename, m_unpackPath)

                    ' Files whose names match none of the three handled below are ignored.
                    Dim m_unpackedFiles As IO.FileInfo() = New IO.DirectoryInfo(m_unpackPath).GetFiles

                    'Рестор calls и archive
                    For Each m_file As IO.FileInfo In m_unpackedFiles
                        If m_file.Name = "archive.csv" OrElse m_file.Name = "calls.csv" Then

                            ' Each call file gets a new queue and worker group; the previous group
                            ' has been stopped and waited on before Continue For.
                            _preparedCommands = New List(Of SqlCommand)
                            Dim m_insertCallThresholds As New List(Of Threading.Thread)
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            m_insertCallThresholds.Add(New Threading.Thread(AddressOf InsertCallWorker) With {.IsBackground = True})
                            ' Set before the threads start, so the count already holds 8 when the
                            ' first worker can decrement it.
                            _liveWorkers = m_insertCallThresholds.Count
                            m_insertCallThresholds.ForEach(Sub(x) x.Start())

                            RaiseEvent StatusChange(My.Resources.Info.ArchiveRestoringDataFromArchive)
                            ' Template command whose parameters DeriveParameters reads from the
                            ' server's definition of the procedure, so CSV columns are matched to
                            ' whatever parameters it declares.
                            Dim m_cmd As New SqlCommand("ab_archive_addcall", conn) With {.CommandType = CommandType.StoredProcedure}
                            SqlCommandBuilder.DeriveParameters(m_cmd)
                            params.Clear()
                            ' Derived names carry the leading @, for example @pbxid, so CSV
                            ' headers are lower-cased and given an @ before lookup.
                            For g = 0 To m_cmd.Parameters.Count - 1
                                params.Add(m_cmd.Parameters(g).ParameterName.ToLower, g)
                            Next
                            Using m_stream As New IO.StreamReader(m_file.FullName)
                                Using m_csvFile As CsvReader = New CsvReader(m_stream, True)
                                    Dim m_headers As String() = m_csvFile.GetFieldHeaders()
                                    ' Progress is throttled to at most one report per 0.2 s, and
                                    ' the first report comes no sooner than 0.2 s after reading
                                    ' starts.
                                    Dim m_lastProgressRaised As DateTime = DateTime.Now.AddSeconds(0.2)

                                    While m_csvFile.ReadNextRecord()
                                        'send progress
                                        If DateTime.Compare(Date.Now, m_lastProgressRaised) > 0 Then
                                            RaiseEvent Progress(CInt(m_stream.BaseStream.Length), CInt(m_stream.BaseStream.Position))
                                            RaiseEvent StatusChange(My.Resources.Info.ArchiveRestoringDataFromArchive & ": " & _parsedRecords)
                                            m_lastProgressRaised = DateTime.Now.AddSeconds(0.2)
                                        End If

                                        Dim m_usingCmd As SqlCommand = m_cmd.Clone
                                        m_cmd.Connection = conn
                                        Dim m_param As SqlParameter
                                        ' A header with no matching parameter is skipped, and any
                                        ' exception for one column is swallowed, so a bad column
                                        ' does not drop the row.
                                        For fieldIndex As Integer = 0 To m_csvFile.FieldCount - 1
                                            Dim m_itemid As String = m_headers(fieldIndex)
                                            Try
                                                Dim m_paramKey As String = "@" & m_itemid.ToLower
                                                If params.ContainsKey(m_paramKey) Then
                                                    m_param = m_usingCmd.Parameters(params(m_paramKey))
                                                    ' With RestoreIgnoreIdentity set, the ID parameter
                                                    ' is not assigned from this row.
                                                    If m_headers(fieldIndex) <> "ID" OrElse RestoreIgnoreIdentity = False Then
                                                        Try
                                                            m_csvValue = m_csvFile.Item(fieldIndex)
                                                            ' Conversion follows the derived SQL type, so for an
                                                            ' Int parameter "42" becomes 42, while a value such
                                                            ' as "abc" fails and is sent as DBNull; an empty
                                                            ' field becomes an empty string for NVarChar and
                                                            ' DBNull for any other type.
                                                            If Not String.IsNullOrEmpty(m_csvValue) Then
                                                                Select Case m_param.SqlDbType
                                                                    Case SqlDbType.DateTime
                                                                        ' CDate parses with the current culture, so a date
                                                                        ' that does not match it falls to the Catch and
                                                                        ' becomes DBNull.
                                                                        m_param.Value = CDate(m_csvValue)
                                                                    Case SqlDbType.SmallInt
                                                                        m_param.Value = CShort(m_csvValue)
                                                                    Case SqlDbType.Int
                                                                        m_param.Value = CInt(m_csvValue)
                                                                    Case SqlDbType.BigInt
                                                                        m_param.Value = CLng(m_csvValue)
                                                                    Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney
                                                                        m_param.Value = CDec(m_csvValue)
                                                                    Case SqlDbType.TinyInt
                                                                        m_param.Value = CByte(m_csvValue)
                                                                    Case Else
                                                                        m_param.Value = m_csvValue
                                                                End Select
                                                            Else
                                                                If m_param.SqlDbType = SqlDbType.NVarChar Then
                                                                    m_param.Value = String.Empty
                                                                Else
                                                                    m_param.Value = DBNull.Value
                                                                End If
                                                            End If
                                                        Catch
                                                            m_param.Value = DBNull.Value
                                                        End Try
                                                    End If
                                                    ' Applied after the CSV value so the override wins;
                                                    ' the parameter is addressed by the literal name
                                                    ' @PBXID.
                                                    If RestorePBXID > 0 AndAlso m_headers(fieldIndex) = "PBXID" Then m_usingCmd.Parameters("@PBXID").Value = RestorePBXID
                                                End If
                                            Catch
                                            End Try
                                        Next

                                        Try
                                            Dim m_threshold As Integer = 0
                                            SyncLock _preparedCommands
                                                _preparedCommands.Add(m_usingCmd)
                                                m_threshold = _preparedCommands.Count
                                            End SyncLock
                                            ' Once more than 100 commands are waiting, the reader
                                            ' pauses 100 ms after each add so the queue stops
                                            ' growing while the workers catch up.
                                            If m_threshold > 100 Then Threading.Thread.Sleep(100)
                                        Catch ex As Exception
                                            RaiseEvent StatusChange(ex.Message)
                                        End Try

                                    End While
                                End Using
                            End Using
                            ' Busy-waits until the workers have taken every queued command, so
                            ' stopping them below does not leave rows behind.
                            While _preparedCommands.Count > 0 AndAlso m_canceled = False
                                ' Nothing drains the queue once every worker has exited.
                                If Threading.Volatile.Read(_liveWorkers) <= 0 Then
                                    m_canceled = True
                                    m_errorText = "All insert workers stopped before the queue was empty."
                                    Exit While
                                End If
                                Threading.Thread.Sleep(1)
                            End While
                            ' This is the stop signal; a command a worker has already taken still
                            ' runs before that worker exits.
                            _preparedCommands = Nothing

                            ' Blocks until every worker of this group has signaled its exit event;
                            ' eight handles is well within WaitAll's limit of 64.
                            WaitHandle.WaitAll(_runningWorkers.ToArray)
                            ' Cleared so the next call file's group waits only on its own events.
                            _runningWorkers.Clear()
                            Continue For
                        ElseIf m_file.Name = "IPv4Traffic.csv" Then
                            'Рестор IPv4Traffic
                            Using m_stream As New IO.StreamReader(m_file.FullName)
                                Using m_csvFile As CsvReader = New CsvReader(m_stream, True)
                                    Dim m_headers As String() = m_csvFile.GetFieldHeaders()
                                    Dim m_lastProgress As DateTime = DateTime.Now.AddSeconds(0.2)

                                    'Подготовка таблицы для BCP
                                    Using m_dt As New DataTable
                                        ' Column names and SqlTypes drive the per-field conversion
                                        ' below, and with no column mappings set SqlBulkCopy maps
                                        ' by ordinal, so this order has to match the IPv4Traffic
                                        ' table.
                                        With m_dt.Columns
                                            .Add("ID", GetType(SqlTypes.SqlGuid))
                                            .Add("PBXID", GetType(SqlTypes.SqlInt32))
                                            .Add("SrcIP", GetType(SqlTypes.SqlInt32))
                                            .Add("SrcPort", GetType(SqlTypes.SqlInt32))
                                            .Add("SrcMask", GetType(SqlTypes.SqlByte))
                                            .Add("DstIP", GetType(SqlTypes.SqlInt32))
                                            .Add("DstPort", GetType(SqlTypes.SqlInt32))
                                            .Add("DstMask", GetType(SqlTypes.SqlByte))
                                            .Add("StartDateTime", GetType(SqlTypes.SqlDateTime))
                                            .Add("SessionDuration", GetType(SqlTypes.SqlInt32))
                                            .Add("FromAbonentID", GetType(SqlTypes.SqlInt32))
                                            .Add("ToAbonentID", GetType(SqlTypes.SqlInt32))
                                            .Add("CategoryID", GetType(SqlTypes.SqlInt32))
                                            .Add("Octets", GetType(SqlTypes.SqlInt64))
                                            .Add("Protocol", GetType(SqlTypes.SqlByte))
                                        End With

                                        ' FireTriggers runs the table's insert triggers;
                                        ' UseInternalTransaction makes each batch commit or roll
                                        ' back on its own.
                                        Using m_bcp As New SqlBulkCopy(conn, SqlBulkCopyOptions.FireTriggers Or SqlBulkCopyOptions.UseInternalTransaction, Nothing)
                                        m_bcp.DestinationTableName = "IPv4Traffic"

                                        Do While m_csvFile.ReadNextRecord()
                                            'send progress
                                            If DateTime.Compare(Date.Now, m_lastProgress) > 0 Then
                                                ' The total is unknown here, so 0 is sent with the
                                                ' running record index.
                                                RaiseEvent Progress(0, CInt(m_csvFile.CurrentRecordIndex))
                                                RaiseEvent StatusChange(My.Resources.Info.ArchiveRestoringDataFromArchive & ": " & m_csvFile.CurrentRecordIndex)
                                                m_lastProgress = DateTime.Now.AddSeconds(0.2)
                                            End If

                                            Dim m_row As DataRow = m_dt.NewRow
                                            Dim m_fieldType As String
                                            Dim m_fieldValue As String
                                            For i = 0 To m_csvFile.FieldCount - 1
                                                Dim m_fieldName As String = m_headers(i)
                                                Try
                                                    ' Columns(name) returns Nothing for a header that is
                                                    ' not in the table, so reading DataType throws and
                                                    ' the empty Catch skips that field; the type is
                                                    ' matched by its full name string.
                                                    m_fieldType = m_dt.Columns(m_fieldName).DataType.ToString
                                                    m_fieldValue = m_csvFile(i)
                                                    Select Case m_fieldType
                                                        Case "System.Data.SqlTypes.SqlDateTime"
                                                            m_row(m_fieldName) = CDate(m_fieldValue)
                                                        Case "System.Data.SqlTypes.SqlInt32"
                                                            m_row(m_fieldName) = CInt(m_fieldValue)
                                                        Case "System.Data.SqlTypes.SqlByte"
                                                            m_row(m_fieldName) = CByte(m_fieldValue)
                                                        Case "System.Data.SqlTypes.SqlInt64"
                                                            m_row(m_fieldName) = CLng(m_fieldValue)
                                                        Case "System.Data.SqlTypes.SqlGuid"
                                                            m_row(m_fieldName) = New SqlTypes.SqlGuid(m_fieldValue)
                                                        Case Else
                                                            m_row(m_fieldName) = m_fieldValue
                                                    End Select

                                                    ' Overrides are applied after the CSV value, so
                                                    ' restored rows get the chosen PBXID and fresh ID
                                                    ' keys instead of the archived ones.
                                                    If RestorePBXID > 0 AndAlso m_fieldName = "PBXID" Then m_row("PBXID") = RestorePBXID
                                                    If RestoreIgnoreIdentity AndAlso m_fieldName = "ID" Then m_row("ID") = Guid.NewGuid()
                                                Catch
                                                End Try
                                            Next
                                            ' Fields that failed or were absent stay DBNull in the
                                            ' row.
                                            m_dt.Rows.Add(m_row)
                                            Try
                                                ' Rows are sent in batches of 1001. The table is
                                                ' cleared after each write.
                                                If m_dt.Rows.Count > 1000 Then
                                                    m_bcp.WriteToServer(m_dt)
                                                    m_dt.Rows.Clear()
                                                End If
                                            Catch ex As Exception
                                                ' A failed batch's rows are dropped, the error is
                                                ' recorded and reading goes on; the restore still
                                                ' reports success, with this text passed to the Done
                                                ' message.
                                                m_dt.Rows.Clear()
                                                m_errorText = ex.Message
                                                RaiseEvent StatusChange(ex.Message)
                                            End Try
                                        Loop

                                        ' Flushes the final partial batch; an exception here is
                                        ' not caught locally and ends the whole restore through
                                        ' the outer Catch.
                                        If m_dt.Rows.Count > 0 Then
                                            m_bcp.WriteToServer(m_dt)
                                        End If
                                        End Using
                                    End Using
                                End Using
                            End Using
                        End If
                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Any exception from unpacking, connecting or deriving parameters ends the restore
            ' here as a failure.
            m_canceled = True
            m_errorText = ex.Message
            RaiseEvent StatusChange(ex.Message)
        Finally
            ' Stops any workers still running when the restore ended by an exception.
            _preparedCommands = Nothing
            Try
                ' Deletes the temp folder recursively; a failure to delete is ignored so that
                ' Complete is still raised.
                If m_unpackPath IsNot Nothing AndAlso IO.Directory.Exists(m_unpackPath) Then IO.Directory.Delete(m_unpackPath, True)
            Catch
            End Try
            ' The success flag depends only on m_canceled. An exception caught above sets it.
            If m_canceled = False Then
                ' Done is a format string that receives the last non-fatal error text, which stays
                ' empty if none occurred.
                RaiseEvent Complete(True, String.Format(My.Resources.Info.Done, m_errorText))
            Else
                ' The message is the exception text, or the workers-stopped text set in the drain
                ' loop.
                RaiseEvent Complete(False, m_errorText)
            End If
        End Try

    End Sub

End Class
