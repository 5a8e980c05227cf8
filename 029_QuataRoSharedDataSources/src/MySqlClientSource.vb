' Polls a MySQL table on a one-shot timer and streams rows to the host as quoted, comma-separated
' lines, tracking progress by each row's end time. The query adds a computed column col, the date
' column plus the duration column in seconds, keeps rows whose col is later than the saved LastID,
' and orders by it; col is read for tracking but left out of the output. LastID holds that date
' and is advanced after every row, while LastDate follows the date column. Each tick disarms the
' timer, scans, saves through OnSaveConfiguration and re-arms it.
Imports System.Globalization
Imports MySql.Data.MySqlClient

Public Class MySqlClientSource
    Inherits Global.QuataRo.Shared.DataSources.StreamDataSource
    Implements IDisposable

    Public Const DataSourceName As String = "MySql"
    ''' <summary>
    ''' Filled by the constructor, so every method can rely on it until Dispose clears it.
    ''' </summary>
    Private _configuration As MySqlClientSourceSettings = Nothing
    Private _scannerTimer As System.Threading.Timer
    Private disposedValue As Boolean

    Public Sub New()
        _configuration = New MySqlClientSourceSettings
    End Sub

    Public Overrides Property Configuration As String
        Get
            Return _configuration.ToString()
        End Get
        Set(value As String)
            ' Parsing or restart errors are passed on to the caller.
            _configuration = If(Not String.IsNullOrEmpty(value), Extensions.Serializer.FromXml(Of MySqlClientSourceSettings)(_configuration, value), New MySqlClientSourceSettings())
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
            Return My.Resources.MySqlDatabase
        End Get
    End Property

    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.IsFetcher, StreamDataSourceCaps.ReceiveData}
        End Get
    End Property

    ''' <summary>
    ''' This source has no scan flag, so a running tick is not asked to stop; disposing the timer
    ''' only prevents further ticks.
    ''' </summary>
    Public Overrides Sub Close()
        _scannerTimer.Dispose()
        _scannerTimer = Nothing
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    Public Overrides Sub Open()
        ' Created with no due time and fired once after 1 ms; each tick re-arms it, so ticks never
        ' overlap.
        _scannerTimer = New System.Threading.Timer(New System.Threading.TimerCallback(AddressOf Timer_Elapsed))
        _scannerTimer.Change(1, System.Threading.Timeout.Infinite)
        OnMessage(Me, New DataSourceMessageEventArgs(String.Format("MySql scanner opened with update interval: {0}", _configuration.RefreshInterval)))
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Public Overrides Sub Send(DataToSend As Byte())
        ' Not implemented
    End Sub

    Public Overrides Function IsOpened() As Boolean
        Return _scannerTimer IsNot Nothing
    End Function

    Private Sub ApplyConfiguration()
        If IsOpened Then
            Close()
            Open()
        End If
    End Sub

    Private Sub Timer_Elapsed(ByVal FetchState As Object)
        ' stop the fetch timer 
        _scannerTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)

        Dim rowProcessed As Integer = 0
        ' Holds the starting LastID only for the message below; the saved LastID itself is
        ' advanced inside the row loop.
        Dim actualLastId As Date = _configuration.LastID
        ' Starts at Date.MinValue, so the first row's col always becomes the new maximum.
        Dim maxId As Date
        Dim actualLastDate As Date = _configuration.LastDate

        Try
            Using SqlCon As New MySqlConnection(_configuration.ConnectionString)
                SqlCon.Open()

                Dim SqlDateFilter As String = String.Empty
                ' When a date column is set, rows must start no earlier than the day before
                ' LastDate, at midnight.
                If _configuration.DateFieldName.Length > 0 Then
                    SqlDateFilter = String.Format("AND {0}>='{1:yyyyMMdd}'", _configuration.DateFieldName, actualLastDate.AddDays(-1))
                End If

                ' Read DataBase
                Using SqlMyReader As MySqlDataReader = New MySqlCommand(String.Format("SELECT *,({2} + INTERVAL duration SECOND) as col  FROM {0} HAVING col>'{1:yyyy-MM-dd HH:mm:ss}' {3} ORDER BY col", _configuration.TableName, _configuration.LastID, _configuration.DateFieldName, SqlDateFilter), SqlCon).ExecuteReader
                    If SqlMyReader.HasRows Then
                        ' prepare Tariscope Import commands
                        Dim XLine As New System.Text.StringBuilder("#")
                        ' The loop stops at FieldCount - 2 because col is the last column and
                        ' stays out of the header and rows.
                        For rr As Integer = 0 To SqlMyReader.FieldCount - 2
                            XLine.Append(String.Format("""{0}"",", SqlMyReader.GetName(rr)))
                        Next
                        XLine.Remove(XLine.Length - 1, 1)
                        XLine.Append(vbCrLf)

                        ' Process all rows
                        While SqlMyReader.Read()
                            For r As Integer = 0 To SqlMyReader.FieldCount - 2
                                Dim val As Object = SqlMyReader(r)
                                ' InvariantCulture keeps dates and numbers in one format whatever
                                ' the machine's culture.
                                XLine.AppendFormat(CultureInfo.InvariantCulture, """{0}"",", val)
                            Next
                            XLine.Remove(XLine.Length - 1, 1)
                            XLine.Append(vbCrLf)
                            ' Signal data to provider 
                            OnReceiveData(Me, New DataSourceReceiveEventArgs(System.Text.Encoding.Default.GetBytes(XLine.ToString())))
                            ' Update last date 
                            If _configuration.DateFieldName.Length > 0 Then Date.TryParse(CStr(SqlMyReader(_configuration.DateFieldName)), actualLastDate)
                            XLine.Length = 0
                            ' Mark row processed 
                            rowProcessed += 1

                            ' The running maximum goes straight into LastID after every row, so it
                            ' has already moved if the scan later fails; LastDate is stored only
                            ' at the end.
                            Dim colDate As Date = SqlMyReader.GetDateTime(SqlMyReader.FieldCount - 1)
                            If colDate > maxId Then maxId = colDate
                            _configuration.LastID = maxId
                        End While

                    End If

                    ' Reports the LastID the tick started from, not the one it reached.
                    OnMessage(Me, New DataSourceMessageEventArgs(String.Format("All calls processed - new calls: {0}, LastID={1}, LastDate={2}", rowProcessed, actualLastId, actualLastDate)))

                    ' Update last received for next call or reconnection
                    _configuration.LastDate = actualLastDate
                    ' The host persists the settings, including the LastID advanced in the loop.
                    OnSaveConfiguration(Me, New EventArgs)
                End Using
            End Using

        Catch ex As Exception
            ' Reported as an event, not rethrown, so the exception never escapes the timer thread
            ' and the Finally still re-arms polling.
            OnError(Me, New DataSourceMessageEventArgs(String.Format("{0}", ex.Message)))
        Finally
            ' restart the fetch timer
            Try
                ' One-shot again: the next tick starts RefreshInterval after this one ended. An
                ' interval beyond Int32 milliseconds makes CInt throw; that is reported and the
                ' timer stays stopped.
                _scannerTimer.Change(CInt(_configuration.RefreshInterval.TotalMilliseconds), System.Threading.Timeout.Infinite)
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
                    Catch
                    End Try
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

    ''' <summary>
    ''' Tells the host which settings type the XML in Configuration maps to.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return GetType(MySqlClientSourceSettings)
        End Get
    End Property
End Class
