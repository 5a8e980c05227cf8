' Polls a SQL database on a one-shot timer and streams each new session row to the host as a
' quoted, comma-separated text line. Open arms the timer to fire almost at once. Each tick disarms
' it, queries rows newer than the stored LastDate, raises OnReceiveData per row, records the
' newest date, asks the host to save the configuration, and re-arms the timer for RefreshInterval.
' The timer field doubles as the open flag, and _isScanning lets Close stop a running scan between
' rows. Settings travel as XML through MsLyncSettings, and setting Configuration on an open source
' restarts it.
Imports Microsoft.Data.SqlClient

Public Class MsLync
    Inherits Global.QuataRo.Shared.DataSources.StreamDataSource
    Implements IDisposable

    Public Const DataSourceName As String = "Microsoft Lync"
    ''' <summary>
    ''' Read by every tick and replaced as a whole when Configuration is set; the scan writes
    ''' LastDate back into it.
    ''' </summary>
    Private _configuration As MsLyncSettings = New MsLyncSettings
    ''' <summary>
    ''' Created by Open and disposed by Close; whether it is Nothing is what IsOpened reports.
    ''' </summary>
    Private _scannerTimer As Threading.Timer
    ''' <summary>
    ''' When True, the scan reads three named columns from SessionDetails instead of every column of
    ''' VoipDetailsView.
    ''' </summary>
    Public _isTest As Boolean = False
    ''' <summary>
    ''' True only while a tick runs; Close clears it to ask the row loop to exit, and the tick's
    ''' Finally clears it again.
    ''' </summary>
    Private _isScanning As Boolean = False
    Private disposedValue As Boolean

    Public Overrides Property Configuration As String
        Get
            ' Serializes the live settings, so values the scan has advanced, such as LastDate,
            ' show up in the returned XML.
            Return _configuration.ToString()
        End Get
        Set(value As String)
            ' A null or empty value resets to defaults; otherwise the XML is applied over the
            ' current settings. Any exception, from parsing or from the restart, is passed on to
            ' the caller.
            _configuration = If(Not String.IsNullOrEmpty(value), Extensions.Serializer.FromXml(Of MsLyncSettings)(_configuration, value), New MsLyncSettings)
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
            Return DataSourceName
        End Get
    End Property

    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.IsFetcher, StreamDataSourceCaps.ReceiveData}
        End Get
    End Property


    ''' <summary>
    ''' Order matters: the scan flag is cleared first so a running tick leaves its row loop, then
    ''' the timer is disposed so no new tick starts. Closed is raised even if the source was never
    ''' opened.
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
        ' The timer is created with no due time; Change with 1 ms and an infinite period makes it
        ' fire once almost at once, and each tick re-arms it itself, so ticks never overlap.
        _scannerTimer = New Threading.Timer(New Threading.TimerCallback(AddressOf Timer_Elapsed))
        _scannerTimer.Change(1, Threading.Timeout.Infinite)
        OnMessage(Me, New DataSourceMessageEventArgs(String.Format("MsLync scanner opened with update interval: {0}", _configuration.RefreshInterval)))
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Public Overrides Sub Send(DataToSend As Byte())
        ' not implemented
    End Sub

    Public Overrides Function IsOpened() As Boolean
        Return _scannerTimer IsNot Nothing
    End Function

    Private Sub ApplyConfiguration()

        ' Settings given before Open simply wait for it; an open source is closed and reopened so
        ' a new connection string and interval take effect.
        If IsOpened Then
            Close()
            Open()
        End If
    End Sub

    Private Sub Timer_Elapsed(state As Object)
        ' stop the fetch timer 
        _scannerTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)

        Dim rowProcessed As Integer = 0
        Dim rowFound As Integer = 0
        ' Lower bound for the query and the running maximum of the date column; it is written back
        ' to the settings only after the reader finishes.
        Dim actualLastDate As Date = _configuration.LastDate

        Try
            ' flag activity 
            _isScanning = True

            ' A fresh connection is opened for every tick; a failure here goes to the Catch below
            ' and the timer is still re-armed.
            Using SqlCon As New SqlConnection(_configuration.ConnectionString)
                SqlCon.Open()

                Dim sqlText As String
                If _isTest Then
                    ' Both queries use a strict greater-than, so a row whose time equals the saved
                    ' date is not read again.
                    sqlText = "SELECT SessionIdTime, FromUser, ToUser FROM SessionDetails WHERE SessionIdTime > @LastDate"
                Else
                    sqlText = "SELECT * FROM VoipDetailsView AS vd WHERE SessionIdTime>@LastDate"
                End If
                Dim SqlComm As New SqlCommand(sqlText, SqlCon)
                ' CommandTimeout is in seconds.
                SqlComm.CommandTimeout = 600 ' 10 minuti 
                SqlComm.Parameters.AddWithValue("@LastDate", actualLastDate)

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

                        ' Process all rows
                        While SqlMyReader.Read()

                            ' For each row: format it, send it, then move the working date up to that
                            ' row's DateFieldName value, which must convert with CDate. The query sets
                            ' no order, so the date only moves forward.
                            rowFound += 1
                            For r As Integer = 0 To SqlMyReader.FieldCount - 1
                                ' Dates use the invariant culture so the receiver sees one format
                                ' whatever the machine's culture; other values use their own
                                ' ToString.
                                If TypeOf SqlMyReader(r) Is Date Then
                                    XLine.AppendFormat("""{0}"",", CDate(SqlMyReader(r)).ToString(Globalization.CultureInfo.InvariantCulture))
                                Else
                                    XLine.AppendFormat("""{0}"",", (SqlMyReader(r)).ToString())
                                End If
                            Next
                            XLine.Remove(XLine.Length - 1, 1)
                            XLine.Append(vbCrLf)
                            ' Signal data to provider 
                            OnReceiveData(Me, New DataSourceReceiveEventArgs(System.Text.Encoding.Default.GetBytes(XLine.ToString())))

                            ' Update last date 
                            If CDate(SqlMyReader(_configuration.DateFieldName)) > actualLastDate Then
                                actualLastDate = CDate(SqlMyReader(_configuration.DateFieldName))
                            End If
                            XLine.Length = 0

                            ' Mark row processed 
                            rowProcessed += 1

                            ' Checked after each row so Close can cut a long scan short; rows
                            ' already sent have advanced actualLastDate, which is still saved
                            ' below.
                            If Not _isScanning Then
                                Exit While
                            End If
                        End While
                    End If

                    Logger.Advice(String.Format("Records scanned: {0}, Records processed: {1}", rowFound, rowProcessed))

                    OnMessage(Me, New DataSourceMessageEventArgs(String.Format("All calls processed - new rows processed: {0}, LastDate={1}", rowProcessed, actualLastDate)))

                    ' Update last received for next call or reconnection
                    _configuration.LastDate = actualLastDate
                    ' Reached only after a query that finished; if anything above threw, LastDate
                    ' keeps its old value and the same rows are fetched again on the next tick.
                    OnSaveConfiguration(Me, New EventArgs)
                End Using
            End Using

        Catch ex As Exception
            ' Errors are raised as events rather than rethrown, so they never escape the timer
            ' thread and the Finally can re-arm polling.
            OnError(Me, New DataSourceMessageEventArgs(String.Format("{0}", ex.Message)))
        Finally
            _isScanning = False
            ' restart the fetch timer
            Try
                ' An infinite period keeps the timer one-shot, so the next tick starts
                ' RefreshInterval after this one ended, e.g. 1 minute by default. CInt throws for
                ' intervals beyond Int32 milliseconds (about 24.8 days); that is reported and the
                ' timer stays stopped.
                _scannerTimer.Change(CInt(_configuration.RefreshInterval.TotalMilliseconds), Threading.Timeout.Infinite)
            Catch ex As Exception
                OnError(Me, New DataSourceMessageEventArgs(String.Format("{0}", ex.Message)))
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Releases the timer and drops the settings; it raises no Closed event. A second call skips
    ''' the cleanup.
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
            Return GetType(MsLyncSettings)
        End Get
    End Property
End Class

''' <summary>
''' Each property initializer is the default used when Configuration is set to an empty value.
''' </summary>
<Serializable()>
Public Class MsLyncSettings
    Public Property ConnectionString As String = "Data Source=LYNCSERVERNAME;Integrated Security=True;User ID=;Password=;Initial Catalog=LcsCdr;Application name=Tariscope"
    ''' <summary>
    ''' TimeSpan is kept out of the XML and carried as a tick count under the element name
    ''' RefreshInterval; the 1-minute default is written as 600000000.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property RefreshInterval As TimeSpan = New TimeSpan(0, 0, 1, 0)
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
    ''' Defaults to the moment the settings object is created, so a fresh configuration reads only
    ''' rows newer than that.
    ''' </summary>
    Public Property LastDate As Date = Date.Now
    ''' <summary>
    ''' The column that advances LastDate; it must be in the query's result and convert with CDate,
    ''' or the row loop throws and nothing is saved.
    ''' </summary>
    Public Property DateFieldName As String = "SessionIdTime"

    Public Overrides Function ToString() As String
        Return Extensions.Serializer.ToXml(Me)
    End Function
End Class
