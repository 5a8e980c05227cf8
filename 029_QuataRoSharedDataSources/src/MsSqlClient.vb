' Polls a SQL database table on a one-shot timer and streams each new row to the host as a quoted,
' comma-separated text line. Progress is kept in LastID and LastDate. With non-Guid ids the query
' asks for ids greater than LastID; with Guid ids it reads the whole date-filtered table in date
' order and skips rows until the saved id is seen. An optional date column narrows the query to
' rows from the day before LastDate on, stored either as a datetime or as Unix seconds. Each tick
' disarms the timer, scans, saves the new position through OnSaveConfiguration and re-arms; Close
' clears _isScanning to stop a scan between rows.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Extensions

Public Class MsSqlClientSource
    Inherits Global.QuataRo.Shared.DataSources.StreamDataSource
    Implements IDisposable

    Public Const DataSourceName As String = "MsSql"
    ''' <summary>
    ''' Read by every tick and replaced as a whole when Configuration is set; the scan writes LastID
    ''' and LastDate back into it.
    ''' </summary>
    Private _configuration As MsSqlClientSourceSettings = New MsSqlClientSourceSettings
    Private _scannerTimer As Threading.Timer
    ''' <summary>
    ''' True only while a tick runs; Close clears it so the row loop exits after the current row.
    ''' </summary>
    Private _isScanning As Boolean = False
    Private disposedValue As Boolean

    ''' <summary>
    ''' Unix epoch, used by ToUnixTime and FromUnixTime for integer date columns.
    ''' </summary>
    Private Shared ReadOnly UnixStartDate As Date = New Date(1970, 1, 1)

    Public Sub New()

    End Sub

    Public Overrides Property Configuration As String
        Get
            Return _configuration.ToString()
        End Get
        Set(value As String)

            If Not String.IsNullOrEmpty(value) Then
                ' Parsing or restart errors are passed on to the caller.
                _configuration = Extensions.Serializer.FromXml(Of MsSqlClientSourceSettings)(_configuration, value)
            Else
                _configuration = New MsSqlClientSourceSettings()
            End If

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
            ' The description comes from a localizable resource, while InterfaceName stays the
            ' fixed constant.
            Return My.Resources.MsSqlDatabase
        End Get
    End Property

    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.IsFetcher, StreamDataSourceCaps.ReceiveData}
        End Get
    End Property


    ''' <summary>
    ''' Same stopping order as the other sources: clear the scan flag, wait, then dispose the timer
    ''' so no new tick starts.
    ''' </summary>
    Public Overrides Sub Close()

        If _isScanning Then
            _isScanning = False
            ' wait for a complete scanner loop 
            Threading.Thread.Sleep(3000)
        End If

        If _scannerTimer IsNot Nothing Then
            _scannerTimer.Dispose()
            _scannerTimer = Nothing
        End If

        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    Public Overrides Sub Open()
        ' Created with no due time and fired once after 1 ms; each tick re-arms it, so ticks never
        ' overlap.
        _scannerTimer = New Threading.Timer(New Threading.TimerCallback(AddressOf Timer_Elapsed))
        _scannerTimer.Change(1, Threading.Timeout.Infinite)
        OnMessage(Me, New DataSourceMessageEventArgs(String.Format("MsSql scanner opened with update interval: {0}", _configuration.RefreshInterval)))
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Public Overrides Sub Send(DataToSend As Byte())
        ' not implemented
    End Sub

    Public Overrides Function IsOpened() As Boolean
        Return _scannerTimer IsNot Nothing
    End Function

    ''' <summary>
    ''' Restarts only when open, so new settings take effect at once; a closed source just keeps
    ''' them for Open.
    ''' </summary>
    Private Sub ApplyConfiguration()

        If IsOpened Then
            Close()
            Open()
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the epoch converted to local time, so a local DateSrc gives the matching UTC
    ''' seconds; one day after the epoch gives 86400. CInt rounds fractional seconds and overflows
    ''' for dates past early 2038.
    ''' </summary>
    Private Function ToUnixTime(ByVal DateSrc As Date) As Integer
        Return CInt((DateSrc - UnixStartDate.ToLocalTime()).TotalSeconds)
    End Function

    ''' <summary>
    ''' Inverse of ToUnixTime: counts seconds from the epoch as UTC and returns the result in local
    ''' time.
    ''' </summary>
    Private Function FromUnixTime(unixtime As Integer) As Date
        Return UnixStartDate.AddSeconds(unixtime).ToLocalTime()
    End Function

    Private Sub Timer_Elapsed(state As Object)
        ' stop the fetch timer 
        _scannerTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)

        Dim rowProcessed As Integer = 0
        Dim rowFound As Integer = 0
        ' Both positions start from the saved settings and are written back only after the reader
        ' finishes.
        Dim actualLastId As String = _configuration.LastID
        Dim actualLastDate As Date = _configuration.LastDate

        Try
            ' flag activity 
            _isScanning = True

            Using SqlCon As New SqlConnection(_configuration.ConnectionString)
                SqlCon.Open()

                Dim SqlDateFilter As String = String.Empty
                ' An empty DateFieldName turns the date filter off. Otherwise the bound is the day
                ' before LastDate cut to midnight, e.g. day D at 14:00 gives day D-1 at 00:00, so
                ' boundary rows are read again and the id check or Guid skip decides which are
                ' new.
                If _configuration.DateFieldName.Length > 0 Then
                    If _configuration.DateType = MsSqlClientSourceSettings.FieldTypeEnum.DateTime Then
                        ' Only DateTime uses the quoted yyyyMMdd form; any other DateType, Integer
                        ' included, compares against Unix seconds.
                        SqlDateFilter = String.Format("AND {0}>='{1:yyyyMMdd}'", _configuration.DateFieldName, actualLastDate.AddDays(-1))
                    Else
                        SqlDateFilter = String.Format("AND {0}>={1}", _configuration.DateFieldName, ToUnixTime(actualLastDate.AddDays(-1)))
                    End If
                End If

                Dim SqlText As String = String.Empty
                ' For Guid ids no id comparison is made: all date-filtered rows come back in date
                ' order and the skip in the loop finds where to resume. Other id types filter on
                ' @LastID and are ordered by the id.
                If _configuration.IdType = MsSqlClientSourceSettings.FieldTypeEnum.Guid Then
                    SqlText = String.Format("SELECT * FROM {0} WHERE 1=1 {1} ORDER BY {2}", _configuration.TableName, SqlDateFilter, _configuration.DateFieldName)
                Else
                    SqlText = String.Format("SELECT * FROM {0} WHERE {1}>@LastID {2} ORDER BY {1}", _configuration.TableName, _configuration.IDFieldName, SqlDateFilter)
                End If

                ' The full query text goes to the log for diagnosis.
                Logger.Advice(String.Format("Requesting SQL DataSource: {0}", SqlText))

                Dim SqlComm As New SqlCommand(SqlText, SqlCon)
                SqlComm.CommandTimeout = 600 ' 10 minuti
                If _configuration.IdType <> MsSqlClientSourceSettings.FieldTypeEnum.Guid Then
                    ' Only the non-Guid query has a @LastID placeholder; If turns a Nothing LastID
                    ' into an empty string.
                    SqlComm.Parameters.AddWithValue("@LastID", If(_configuration.LastID, String.Empty))
                End If
                ' Read DataBase
                Using SqlMyReader As SqlDataReader = SqlComm.ExecuteReader

                    If (SqlMyReader.HasRows) Then
                        ' prepare Tariscope Import commands 
                        Dim XLine As New System.Text.StringBuilder("#")
                        For rr As Integer = 0 To SqlMyReader.FieldCount - 1
                            XLine.Append(String.Format("""{0}"",", SqlMyReader.GetName(rr)))
                        Next
                        XLine.Remove(XLine.Length - 1, 1)
                        XLine.Append(vbCrLf)

                        ' Becomes True once the saved Guid is seen; until then every row is
                        ' skipped in Guid mode.
                        Dim found As Boolean = False

                        ' Process all rows 
                        While SqlMyReader.Read()

                            rowFound += 1

                            ' Every row's id is logged at debug level, skipped rows included.
                            If Logger.Instance.Loglevel = LogLevels.Debug Then
                                Logger.Debug(SqlMyReader(_configuration.IDFieldName).ToString)
                            End If

                            ' option skip all rows that have an indexid less than the indexid
                            If Not found AndAlso _configuration.IdType = MsSqlClientSourceSettings.FieldTypeEnum.Guid AndAlso Not _configuration.LastID.IsNullOrWhitespace Then
                                ' The matching row is skipped too, via Continue While, so output
                                ' resumes after it: rows A, B, C, D with LastID B send C and D. If
                                ' the saved id never appears, every row is skipped and LastID
                                ' stays put; an empty LastID skips nothing. Skipped rows count in
                                ' rowFound but not rowProcessed.
                                If _configuration.LastID = SqlMyReader(_configuration.IDFieldName).ToString Then
                                    Logger.Advice(String.Format(String.Format("Found Last ID: {0}, continue from next record.", _configuration.LastID)))
                                    found = True
                                End If
                                Continue While
                            End If

                            For r As Integer = 0 To SqlMyReader.FieldCount - 1
                                ' Values use their default ToString, so dates follow the current
                                ' culture here.
                                XLine.AppendFormat("""{0}"",", SqlMyReader(r).ToString())
                            Next
                            XLine.Remove(XLine.Length - 1, 1)
                            XLine.Append(vbCrLf)
                            ' Signal data to provider 
                            OnReceiveData(Me, New DataSourceReceiveEventArgs(System.Text.Encoding.Default.GetBytes(XLine.ToString())))
                            ' Update last ID
                            Try
                                ' Positions are overwritten, not compared, so they end at the last
                                ' row sent, which relies on the ORDER BY. The id is set before the
                                ' date, so a failing date read, such as an empty DateFieldName,
                                ' still keeps the new id; the empty Catch lets the scan go on. A
                                ' DateType other than DateTime or Integer leaves the date
                                ' unchanged.
                                actualLastId = SqlMyReader(_configuration.IDFieldName).ToString()

                                If _configuration.DateType = MsSqlClientSourceSettings.FieldTypeEnum.DateTime Then
                                    ' Update last DateTime
                                    actualLastDate = CDate(SqlMyReader(_configuration.DateFieldName))
                                ElseIf _configuration.DateType = MsSqlClientSourceSettings.FieldTypeEnum.Integer Then
                                    ' Update last unix date
                                    actualLastDate = FromUnixTime(CInt(SqlMyReader(_configuration.DateFieldName)))
                                End If
                            Catch : End Try

                            XLine.Length = 0
                            ' Mark row processed 
                            rowProcessed += 1

                            ' Checked after each row so Close can stop a long scan; positions
                            ' reached so far are still saved below.
                            If Not _isScanning Then
                                Exit While
                            End If

                        End While


                    End If

                    Logger.Advice(String.Format("Records scanned: {0}, Records processed: {1}", rowFound, rowProcessed))

                    OnMessage(Me, New DataSourceMessageEventArgs(String.Format("All calls processed - new rows processed: {0}, LastID={1}, LastDate={2}", rowProcessed, actualLastId, actualLastDate)))

                    ' Update last received for next call or reconnection
                    _configuration.LastID = actualLastId
                    ' Reached only when the reader finished; an exception mid-scan leaves both
                    ' saved positions unchanged, so the same rows are fetched again next tick.
                    _configuration.LastDate = actualLastDate

                    OnSaveConfiguration(Me, New EventArgs)

                End Using
            End Using

        Catch ex As Exception
            ' Reported as an event, not rethrown, so the exception never escapes the timer thread
            ' and the Finally can re-arm polling.
            OnError(Me, New DataSourceMessageEventArgs(String.Format("{0}", ex.Message)))
        Finally
            _isScanning = False
            ' restart the fetch timer 
            Try
                ' One-shot again: the next tick starts RefreshInterval after this one ended, 10
                ' minutes by default. An interval beyond Int32 milliseconds makes CInt throw; that
                ' is reported and the timer stays stopped.
                _scannerTimer.Change(CInt(_configuration.RefreshInterval.TotalMilliseconds), Threading.Timeout.Infinite)
            Catch ex As Exception
                OnError(Me, New DataSourceMessageEventArgs(String.Format("{0}", ex.Message)))
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Releases the timer and drops the settings without raising Closed; a second call skips the
    ''' cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose managed resources here
                If _scannerTimer IsNot Nothing Then
                    Try
                        _scannerTimer.Dispose()
                    Catch : End Try

                    _scannerTimer = Nothing
                End If
            End If

            ' Free unmanaged resources (unmanaged objects) here and set large fields to null here
            _configuration = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return GetType(MsSqlClientSourceSettings)
        End Get
    End Property
End Class

''' <summary>
''' Each property initializer is the default used when Configuration is set to an empty value.
''' </summary>
<Serializable()>
Public Class MsSqlClientSourceSettings
    ''' <summary>
    ''' Only Guid matters for IdType, and only DateTime and Integer matter for DateType in the scan.
    ''' </summary>
    Enum FieldTypeEnum
        Unknown = 0
        [Integer] = 1
        Guid = 2
        DateTime = 3
    End Enum
    Public Property IdType As FieldTypeEnum = FieldTypeEnum.Integer
    Public Property DateType As FieldTypeEnum = FieldTypeEnum.DateTime
    Public Property ConnectionString As String = "Data Source=CDRSOURCE;Initial Catalog=CDR;User ID=test;Password=;"
    Public Property TableName As String = "cdr"
    ''' <summary>
    ''' Stored in XML as ticks under the element name RefreshInterval; the 10-minute default is
    ''' 6000000000.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property RefreshInterval As TimeSpan = New TimeSpan(0, 10, 0)
    <System.Xml.Serialization.XmlElement("RefreshInterval")>
    Public Property RefreshIntervalTicks As Long
        Get
            Return RefreshInterval.Ticks
        End Get
        Set(value As Long)
            RefreshInterval = New TimeSpan(value)
        End Set
    End Property

    ''' <summary>
    ''' Empty means no Guid skipping; the first scan starts from the beginning of the filtered rows.
    ''' </summary>
    Public Property LastID As String = String.Empty
    Public Property IDFieldName As String = "uniqueid"
    ''' <summary>
    ''' An early default so the first scan's date filter admits old rows.
    ''' </summary>
    Public Property LastDate As Date = New Date(2000, 1, 1)
    ''' <summary>
    ''' Empty by default, which turns the date filter off.
    ''' </summary>
    Public Property DateFieldName As String = String.Empty

    Public Overrides Function ToString() As String
        Return Extensions.Serializer.ToXml(Me)
    End Function
End Class
