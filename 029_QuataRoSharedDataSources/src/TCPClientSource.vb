Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports QuataRo.Shared.Extensions
Imports System.Linq
Imports System.Net.Sockets


''' <summary>
''' Stream data source on a plain IPv4 TCP socket. Open connects and starts a chain of asynchronous
''' receives, each posting the next one, that runs until the peer closes or an error occurs. Each
''' received chunk either passes through a simple text login exchange (answering the configured
''' login and password prompts) or is raised as a receive event. A SocketSession carries the socket,
''' status, accumulated prompt text and creation time from one receive callback to the next. The
''' _socket field marks the current connection; callbacks that belong to an older socket exit
''' quietly, and a closed connection leaves _socket Nothing and raises a Closed event.
''' </summary>
Public Class TCPClientSource
    Inherits StreamDataSource
    Implements IDisposable

    Private _configuration As TCPClientSourceSettings = Nothing
    ''' <summary>
    ''' Nothing means closed. Receive callbacks compare their own session socket with this field to
    ''' tell a current connection from one already replaced by a reopen.
    ''' </summary>
    Private _socket As Socket

    ''' <summary>
    ''' Constant with name for interface (send to "InterfaceName" property)
    ''' </summary>
    Public Const DataSourceName As String = "TCP Client"
    Private disposedValue As Boolean
    Private _ConfigurationType As Type = GetType(TCPClientSourceSettings)

    Public Sub New()
        _configuration = New TCPClientSourceSettings()
    End Sub

    Public Overrides Property Configuration() As String
        Get
            Return _configuration.ToString()
        End Get
        Set(ByVal value As String)
            ' Parse and reopen errors are only logged, so the caller cannot tell that the
            ' assignment failed; after a failed reopen the source stays closed.
            Try
                If Not String.IsNullOrEmpty(value) Then
                    _configuration = Serializer.FromXml(Of TCPClientSourceSettings)(_configuration, value)
                Else
                    _configuration = New TCPClientSourceSettings()
                End If
                ApplyConfiguration()
            Catch e As Exception
                Logger.Exception(e)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets specific interface name for this data source
    ''' </summary>
    Public Overrides ReadOnly Property InterfaceName() As String
        Get
            Return DataSourceName
        End Get
    End Property

    ''' <summary>
    ''' Get specific interface description
    ''' </summary>
    Public Overrides ReadOnly Property InterfaceDescription() As String
        Get
            Return My.Resources.Resources.TCPClient
        End Get
    End Property


    ''' <summary>
    ''' Gets stream associated to interface
    ''' </summary>
    Public Overrides ReadOnly Property DataStream() As Stream
        Get
            'no system stream here
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Return a List of Capabilities about this interface
    ''' </summary>
    Public Overrides ReadOnly Property Capabilities() As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {
                StreamDataSourceCaps.TextSupport,
                StreamDataSourceCaps.Settings,
                StreamDataSourceCaps.SendData,
                StreamDataSourceCaps.ReceiveData
            }
        End Get
    End Property

    ''' <summary>
    ''' Close stream for this dataSource
    ''' </summary>
    Public Overrides Sub Close()
        ' Each step is guarded, so Close also works when _socket is already Nothing. Closing makes
        ' the pending receive complete; because _socket is Nothing by then, the callback skips the
        ' error log but still raises Closed.
        Try
            Logger.Info("Connection closing by command")
            _socket.Disconnect(False)
        Catch
        End Try
        Try
            _socket.Close()
        Catch
        End Try
        _socket = Nothing

    End Sub


    ''' <summary>
    ''' Open stream for this interface
    ''' </summary>
    Public Overrides Sub Open()
        Try

            Dim taa As TCPAsyncReceiveArgs

            ' The lock serializes Open calls. An existing connection reported by IsConnected makes
            ' Open return without connecting again or raising any event.
            SyncLock Me
                ' Kontrola existujícího připojení
                If IsConnected() Then

                    Return
                End If

                ' Vytvoření TCP klienta
                _socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                ' Blocks until the connection is made or fails; a failure goes to the Catch below.
                _socket.Connect(_configuration.Host, _configuration.Port)

                Dim ss = New SocketSession(_socket)

                ' Vytvoření objektu pro async receive
                taa = New TCPAsyncReceiveArgs() With {
                    .Session = ss
                }

                ' A configured login or password starts the session in Authenticating; for example
                ' Login "admin" with an empty password still starts in Authenticating. With
                ' neither set, data is forwarded from the first chunk.
                If Not _configuration.Login.IsNullOrWhitespace() OrElse Not _configuration.Password.IsNullOrWhitespace() Then
                    taa.Session.Status = DataSourceConnectionState.Authenticating
                Else
                    taa.Session.Status = DataSourceConnectionState.Connected
                End If

                'handle incoming data
                _socket.BeginReceive(taa.data, 0, 4096, SocketFlags.None, New AsyncCallback(AddressOf AsyncReceive), taa)

            End SyncLock

            Logger.Info(String.Format("Connected to: {0}:{1}", _configuration.Host, _configuration.Port))
            ' Raised outside the lock with the status chosen above, either Authenticating or
            ' Connected.
            OnConnectionChanged(Me, New DataSourceConnectionEventArgs(taa.Session.Status))
        Catch
            ' Clears the field so IsOpened returns False, then rethrows the exception to the
            ' caller.
            _socket = Nothing
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Async receive
    ''' </summary>
    Private Sub AsyncReceive(ByVal iar As IAsyncResult)
        ' The state object is the one given to the BeginReceive that scheduled this callback, so
        ' taa.data holds the bytes for this completion.
        Dim taa = CType(iar.AsyncState, TCPAsyncReceiveArgs)
        Dim session As SocketSession = taa.Session

        Dim data As Integer = 0


        Dim receiveError As SocketError = SocketError.Success
        Try
            data = session.Socket.EndReceive(iar, receiveError)
        Catch ex As Exception
            receiveError = SocketError.SocketError
            ' If a newer socket has replaced this session's socket, this old connection's failure
            ' is ignored. If _socket is already Nothing (closed by us), no error is logged but
            ' Closed is still raised.
            If _socket IsNot Nothing AndAlso session.Socket IsNot _socket Then Return
            If _socket IsNot Nothing Then
                Logger.Error(ex.Message)
            End If
            _socket = Nothing
            OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
            Return
        End Try

        ' A fresh buffer for the next receive, because the next receive is posted before this
        ' chunk is processed and must not overwrite taa.data.
        Dim newTaa = New TCPAsyncReceiveArgs() With {.Session = session}

        If receiveError <> SocketError.Success Then
            If _socket IsNot Nothing AndAlso session.Socket IsNot _socket Then Return
            Logger.Debug("Socket closed with error: " & receiveError)
            ' Close tolerates a socket that is already broken. Closed is then raised only for the
            ' current connection, because of the check above.
            Me.Close()
            _socket = Nothing
            OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
        Else
            If data > 0 Then
                ' Posted before processing, so the next read is already waiting while this chunk
                ' is handled, and an exception below does not stop the receive loop.
                session.Socket.BeginReceive(newTaa.data, 0, newTaa.data.Length, SocketFlags.None, New AsyncCallback(AddressOf AsyncReceive), newTaa)

                'process
                Dim d = taa.data.Take(data).ToArray()

                Try
                    If session.Status = DataSourceConnectionState.Authenticating Then
                        ' pokud už se nedotážeme, tak...
                        If DateTime.Compare(session.Created.AddSeconds(60), DateTime.Now) < 0 Then
                            Logger.[Error]("Authentication timeout. Assume no login required.")
                            session.Status = DataSourceConnectionState.Connected
                            OnConnectionChanged(Me, New DataSourceConnectionEventArgs(session.Status))
                            ' zřejmě se do nás nedotážete, tak to dáme všechno dál do proudu
                            OnReceiveData(taa.Session, New DataSourceReceiveEventArgs(d))
                        Else
                            ' Text is collected across chunks so that a prompt split over two
                            ' reads still matches. The login prompt is checked before the password
                            ' prompt, and a match clears the collected text.
                            session.ReceivedString &= System.Text.Encoding.Default.GetString(d)
                            If session.ReceivedString.Contains(_configuration.LoginRequest) Then
                                ' zdá se, že po nás někdo něco chce (login)
                                session.ReceivedString = String.Empty
                                SendCommand(session, _configuration.Login & vbCr)
                            ElseIf session.ReceivedString.Contains(_configuration.PasswordRequest) Then
                                ' tady se ptá na heslo...
                                ' a protože jsme se asi správně zalogovali a máme heslo,
                                ' tady budeme v connected
                                session.ReceivedString = String.Empty
                                ' The session is marked Connected as soon as the password is sent,
                                ' without checking the reply. Text received during the exchange is
                                ' never forwarded to listeners.
                                session.Status = DataSourceConnectionState.Connected
                                SendCommand(session, _configuration.Password & vbCr)

                                OnConnectionChanged(Me, New DataSourceConnectionEventArgs(session.Status))
                            End If
                        End If
                    Else
                        ' Once Connected, every chunk is forwarded unchanged, with the session as
                        ' sender.
                        OnReceiveData(taa.Session, New DataSourceReceiveEventArgs(d))
                    End If
                Catch ex As Exception
                    Logger.Exception(ex)
                End Try
            Else
                ' Zero bytes means the peer closed the connection. The same stale-socket check
                ' applies, and Closed is raised for the current connection only.
                If _socket IsNot Nothing AndAlso session.Socket IsNot _socket Then Return
                Logger.Debug("Socket closed")
                ' socket byl uzavren nami, nemusime vypisovat...
                _socket = Nothing
                OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Send a data to this interface
    ''' </summary>
    Public Overrides Sub Send(ByVal DataToSend() As Byte)
        ' A new SocketAsyncEventArgs is used for each call, and an open socket is required.
        ' SendAsync returns False when the send finished at once, and in that case Completed never
        ' fires, so the handler is called directly to make sure OnSendComplete runs exactly once.
        Dim arg = New SocketAsyncEventArgs()
        arg.SetBuffer(DataToSend, 0, DataToSend.Length)
        AddHandler arg.Completed, AddressOf AsyncSendCompleted 'handler
        If Not _socket.SendAsync(arg) Then
            AsyncSendCompleted(_socket, arg)
        End If
    End Sub

    Private Shared Sub SendCommand(ByVal Session As SocketSession, text As String)
        ' A blocking, UTF-8 encoded send used only for the login and password replies. Incoming
        ' prompt text is decoded with Encoding.Default instead.
        Session.Socket.Send(System.Text.Encoding.UTF8.GetBytes(text))
    End Sub

    ''' <summary>
    ''' handle send completion and update counters
    ''' </summary>
    Private Sub AsyncSendCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        OnSendComplete(sender)
    End Sub

    ''' <summary>
    ''' Return information about connection
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function IsOpened() As Boolean
        ' Only reflects whether _socket is set. A dropped connection counts as closed once a
        ' receive callback has cleared the field.
        Return _socket IsNot Nothing
    End Function

    Private Sub ApplyConfiguration()
        ' A closed source stays closed; only an open one is restarted so new host, port or login
        ' values apply.
        If IsOpened() Then
            Close()
            Open()
        End If
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls do nothing. The socket is closed only when disposing is
        ' True, but the settings are dropped in both cases.
        If Not disposedValue Then
            If disposing Then
                If _socket IsNot Nothing Then

                    Try
                        _socket.Close()
                    Catch

                    End Try
                    _socket = Nothing
                End If
            End If

            _configuration = Nothing
        End If
        disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return _ConfigurationType
        End Get
    End Property


End Class
