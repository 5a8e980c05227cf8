' Runs a TCP listener that accepts clients, optionally takes each one through a login and password
' prompt, then forwards every received chunk to OnReceiveData and broadcasts Send data to each
' client that has passed the prompts. Open binds the port and starts an accept loop. Each accepted
' socket gets a SocketSession in _activeClients, which the accept, receive, send and close paths
' share under SyncLock. Receiving is a chain: each AsyncReceive completion re-arms BeginReceive
' with a fresh TCPAsyncReceiveArgs before it handles its data. Setting Configuration while open
' closes and reopens the listener so that a new port takes effect.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports QuataRo.Shared.Extensions

Public Class TCPServerSource
    Inherits StreamDataSource
    Implements IDisposable

    Private _configuration As TCPServerSourceSettings = Nothing
    Private _server As Socket
    ''' <summary>
    ''' Sessions are added on accept and removed only when a receive fails or returns zero bytes. A
    ''' failed login closes the socket, but the session stays listed until its pending receive
    ''' faults.
    ''' </summary>
    Private ReadOnly _activeClients As New List(Of SocketSession)

    Public Const DataSourceName As String = "TCP"

    Public Sub New()
        _configuration = New TCPServerSourceSettings
    End Sub

    Public Overrides Property Configuration As String
        Get
            Return _configuration.ToString
        End Get
        Set(value As String)
            Try
                ' An empty or null value resets to default settings. Anything thrown while
                ' parsing or reopening is caught and logged, so a parse failure leaves the previous
                ' settings in place.
                _configuration = If(String.IsNullOrEmpty(value), New TCPServerSourceSettings, _configuration.FromXml(value))
                ApplyConfiguration()
            Catch ex As Exception
                Global.Logger.Warning(ex.Message)
            End Try
        End Set
    End Property

    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return DataSourceName
        End Get
    End Property
    Public Overrides ReadOnly Property InterfaceDescription As String
        Get
            Return My.Resources.Resources.TCPIPServer
        End Get
    End Property

    Public Overrides ReadOnly Property DataStream As IO.Stream
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From
            {
                StreamDataSourceCaps.HasCloseMethod,
                StreamDataSourceCaps.HasOpenMethod,
                StreamDataSourceCaps.SendData,
                StreamDataSourceCaps.OpenNeededBeforeSend
            }
        End Get
    End Property

    Public Overrides Function IsOpened() As Boolean
        Return _server IsNot Nothing
    End Function
    Public Overrides Function IsConnected() As Boolean
        ' True as soon as any session is listed, including one still sitting at the login or
        ' password prompt.
        Return _activeClients.Count > 0
    End Function
    Public Overrides Sub Close()
        If _server IsNot Nothing Then
            _server.Close()
            ' Closing the listener makes the pending accept callback throw. Because _server is now
            ' Nothing, that callback sees a stale socket and does not re-arm.
            _server = Nothing
            SyncLock _activeClients
                ' The list is not cleared here. Each closed socket makes its pending receive fail,
                ' and AsyncReceive then removes the session.
                _activeClients.ForEach(Sub(x) x.Socket.Close())
            End SyncLock
        End If
        ' Closed is raised even when the server was not open.
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub
    Public Overrides Sub Open()
        _server = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim endpoint As New IPEndPoint(IPAddress.Any, _configuration.Port)
        _server.Bind(endpoint)
        ' Allows up to 5 connections to queue while waiting to be accepted.
        _server.Listen(5)
        Global.Logger.Info($"Listening connections on port: {_configuration.Port}")
        ' Passes the listener as state so the callback can tell whether it still belongs to the
        ' current _server after a reopen.
        _server.BeginAccept(AddressOf AsyncAcceptConnection, _server)
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub
    Public Overrides Sub Send(DataToSend As Byte())
        SyncLock _activeClients
        _activeClients.ForEach(Sub(x)

                                   ' Uses one SocketAsyncEventArgs per client, because a single
                                   ' instance cannot carry two outstanding operations.
                                   Dim e As New SocketAsyncEventArgs
                                   e.SetBuffer(DataToSend, 0, DataToSend.Length)
                                   AddHandler e.Completed, AddressOf AsyncSendCompleted
                                   ' Sessions still at a prompt are skipped. When SendAsync
                                   ' returns False, the send finished synchronously and Completed
                                   ' will not fire, so the handler is called directly to keep
                                   ' OnSendComplete and Dispose running.
                                   If x.Status = DataSourceConnectionState.Connected AndAlso Not x.Socket.SendAsync(e) Then AsyncSendCompleted(x.Socket, e)
                               End Sub)
        End SyncLock
    End Sub

    Private Shared Sub SendCommand(Session As SocketSession, text As String)
        Session.Socket.Send(Encoding.UTF8.GetBytes(text))
    End Sub

    Private Sub SendWelcome(Session As SocketSession)
        Session.Status = DataSourceConnectionState.Connected
        Session.ConnectStep = EnumConnectState.Unknown
        ' The count includes this session, since it is added to the list before any prompt or
        ' welcome is sent.
        SendCommand(Session, $"Welcome {Session.Socket.RemoteEndPoint} to TCP server. {_activeClients.Count} clients already connected." & ControlChars.CrLf)
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Private Shared Sub SendLogin(Session As SocketSession)
        Session.Status = DataSourceConnectionState.Connecting
        Session.ConnectStep = EnumConnectState.Login
        ' Clears the buffer so the next answer is compared on its own, without earlier input.
        Session.ReceivedString = String.Empty
        SendCommand(Session, $"{ControlChars.CrLf}Login:")
    End Sub
    Private Shared Sub SendPassword(Session As SocketSession)
        Session.Status = DataSourceConnectionState.Connecting
        Session.ConnectStep = EnumConnectState.Password
        Session.ReceivedString = String.Empty
        SendCommand(Session, $"{ControlChars.CrLf}Password:")
    End Sub

    Private Sub AsyncAcceptConnection(iar As IAsyncResult)
        Dim server = CType(iar.AsyncState, Socket)
        Dim armed = False
        Try
            Dim client = server.EndAccept(iar)
            ' Re-arms accept right away so other clients can connect while this one is set up. The
            ' armed flag stops the catch block from arming a second time.
            _server.BeginAccept(AddressOf AsyncAcceptConnection, _server)
            armed = True
            If client IsNot Nothing Then
                Global.Logger.Info($"Accepting new connection: {client.RemoteEndPoint.ToString()}")
                Dim session As New SocketSession(client)
                SyncLock _activeClients
                    _activeClients.Add(session)
                End SyncLock
                Dim args As New TCPAsyncReceiveArgs With {.Session = session}
                ' If Login is configured, the client gets the login prompt. If only Password is
                ' set, it goes straight to the password prompt. With both empty, it is welcomed
                ' and its data flows at once.
                If _configuration.Login.IsNullOrEmpty() = False Then
                    SendLogin(session)
                ElseIf _configuration.Password.IsNullOrEmpty() = False Then
                    SendPassword(session)
                Else
                    SendWelcome(session)
                End If
                ' The receive chain starts only after the first prompt or the welcome has been
                ' sent.
                client.BeginReceive(args.data, 0, TCPAsyncReceiveArgs.size, SocketFlags.None, AddressOf AsyncReceive, args)
            End If
        Catch ex As Exception
            Global.Logger.Debug(ex.Message)
            ' Re-arms only when the failure came before the re-arm and this listener is still the
            ' current one, so a listener closed by Close or a reopen is left alone.
            If Not armed AndAlso server Is _server Then
                Try
                    server.BeginAccept(AddressOf AsyncAcceptConnection, server)
                Catch ex2 As Exception
                    Global.Logger.Debug(ex2.Message)
                End Try
            End If
        End Try
    End Sub
    Private Sub AsyncReceive(iar As IAsyncResult)
        Dim args = CType(iar.AsyncState, TCPAsyncReceiveArgs)
        Dim session = args.Session
        Dim bytesReceived = 0

        Try
            ' A failure here, for example on a socket closed by Close or by a failed login, drops
            ' the session quietly.
            bytesReceived = session.Socket.EndReceive(iar)
        Catch ex As Exception
            session.Close()
            SyncLock _activeClients
                _activeClients.Remove(session)
            End SyncLock
            Return
        End Try

        ' Zero bytes means the peer shut down its side of the connection.
        If bytesReceived = 0 Then
            Global.Logger.Info($"Client disconnected: {session.Socket.RemoteEndPoint}")
            session.Close()
            SyncLock _activeClients
                _activeClients.Remove(session)
            End SyncLock
            Exit Sub
        End If

        Dim args1 As New TCPAsyncReceiveArgs With {.Session = session}

        ' Arms the next read into a new buffer before this chunk is processed, so args.data cannot
        ' be overwritten while it is still in use.
        args1.Session.Socket.BeginReceive(args1.data, 0, TCPAsyncReceiveArgs.size, SocketFlags.None, AddressOf AsyncReceive, args1)

        Dim received = args.data.Take(bytesReceived).ToArray()

        ' While a session is Connecting, its bytes are treated as credentials and never reach
        ' OnReceiveData. Input is gathered until a carriage return arrives or more than 5000
        ' characters pile up.
        If session.Status = DataSourceConnectionState.Connecting Then
            session.ReceivedString &= Encoding.UTF8.GetString(received)
            If session.ReceivedString.Contains(vbCr) Or session.ReceivedString.Length > 5000 Then
                Select Case session.ConnectStep
                    Case EnumConnectState.Login
                        ' The login is compared case-insensitively against the text that
                        ' SubstringUntil returns up to the carriage return. For example, a
                        ' configured "Admin" accepts a typed "admin".
                        If String.Compare(_configuration.Login, session.ReceivedString.SubstringUntil(vbCr), True) = 0 Then
                            If _configuration.Password.IsNullOrEmpty() Then SendWelcome(args1.Session) Else SendPassword(args1.Session)
                            Exit Sub
                        Else
                            Global.Logger.Warning($"Invalid login from {session.Socket.RemoteEndPoint}")
                            session.Close()
                            Exit Sub
                        End If
                    Case EnumConnectState.Password
                        ' Unlike the login, the password must match exactly, case included.
                        If _configuration.Password = session.ReceivedString.SubstringUntil(vbCr) Then
                            SendWelcome(args1.Session)
                            Exit Sub
                        Else
                            Global.Logger.Warning($"Invalid password from {session.Socket.RemoteEndPoint}")
                            session.Close()
                            Exit Sub
                        End If
                    ' Handles a Connecting session that has no login or password step set; it is
                    ' welcomed.
                    Case Else
                        SendWelcome(args1.Session)
                        Exit Sub
                End Select
            End If
            Exit Sub
        End If
        ' Only sessions in Connected state reach this point. The sender is the SocketSession, not
        ' this source.
        OnReceiveData(session, New DataSourceReceiveEventArgs(received))
    End Sub
    Private Sub AsyncSendCompleted(sender As Object, e As SocketAsyncEventArgs)
        OnSendComplete(sender)
        ' Each send owns its event args, so they are disposed once the completion has been
        ' reported.
        e.Dispose()
    End Sub

    Private Sub ApplyConfiguration()
        If IsOpened() Then
            ' Reopening raises Closed and then Connected. If Open throws, the setter logs the
            ' error and the source stays closed.
            Close()
            Open()
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                If _server IsNot Nothing Then
                    Close()
                End If
            End If
            _configuration = Nothing
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private _ConfigurationType As Type = GetType(TCPServerSourceSettings)
    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return _ConfigurationType
        End Get
    End Property
End Class

Friend Class TCPAsyncReceiveArgs
    Public Session As SocketSession
    ''' <summary>
    ''' A VB array bound is inclusive, so this holds size + 1 bytes, while each receive asks for at
    ''' most size bytes.
    ''' </summary>
    Public data(TCPAsyncReceiveArgs.size) As Byte
    Public Const size As Integer = 4096
End Class

Public Enum EnumConnectState
    Unknown = 0
    Login = 1
    Password = 2
End Enum

Friend Class SocketSession
    Public Socket As Socket
    ''' <summary>
    ''' Stays Closed until SendLogin, SendPassword or SendWelcome sets it.
    ''' </summary>
    Public Status As DataSourceConnectionState = DataSourceConnectionState.Closed
    Public ConnectStep As EnumConnectState = EnumConnectState.Unknown
    Public ReceivedString As String = String.Empty
    Public Created As DateTime

    Public Sub New(socket As Socket)
        Me.Socket = socket
        Me.Created = DateTime.Now()
    End Sub

    Public Sub Close()
        Me.Socket.Close()
    End Sub
End Class

<Serializable>
<Reflection.Obfuscation(Exclude:=True)>
Public Class TCPServerSourceSettings
    ''' <summary>
    ''' An empty Login and Password means clients skip both prompts.
    ''' </summary>
    Public Property Port As Integer = 513
    Public Property Login As String = String.Empty
    Public Property [Password] As String = String.Empty

    Public Overrides Function ToString() As String
        ' This XML is the Configuration string that the setter reads back through FromXml.
        Return Serializer.ToXml(Me)
    End Function
End Class
