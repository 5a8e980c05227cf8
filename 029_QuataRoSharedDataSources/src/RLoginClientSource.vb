' Connects over TCP to an rlogin server and presents the connection as a stream data source that
' raises receive, send and connection events. Open connects under a lock, starts an asynchronous
' receive chain and sends the rlogin header. AsyncReceive re-arms itself for each read and, while
' the session is Authenticating, answers the login and password prompts. _clientSocket is the
' shared state: Close, failures and Dispose set it to Nothing, IsOpened tests it, and callbacks
' from a socket that is no longer current are dropped.
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Text
Imports QuataRo.Shared.Extensions

Public Class RLoginClientSource
  Inherits StreamDataSource
  Implements IDisposable

  Private _configuration As RLoginClientSourceSettings = Nothing
  Private _clientSocket As Socket
  Public Const DataSourceName As String = "Rlogin client"
  Private disposedValue As Boolean
  Private _ConfigurationType As Type = GetType(RLoginClientSourceSettings)

  Public Sub New()
    _configuration = New RLoginClientSourceSettings()
  End Sub

  Public Overrides Property Configuration As String
    Get
      Return _configuration.ToString()
    End Get
    Set(ByVal value As String)
      Try
        ' An empty or null value resets to default settings. A parse or reconnect failure is
        ' logged but not passed to the caller, so the settings may already be replaced when
        ' reconnecting fails.
        _configuration = If(Not String.IsNullOrEmpty(value), Serializer.FromXml(Of RLoginClientSourceSettings)(_configuration, value), New RLoginClientSourceSettings())
        ApplyConfiguration()
      Catch ex As Exception
        Logger.Exception(ex)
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
      Return My.Resources.Resources.RloginClient
    End Get
  End Property

  Public Overrides ReadOnly Property DataStream As IO.Stream
    Get
      Return Nothing
    End Get
  End Property


  Public Overrides ReadOnly Property Capabilities() As List(Of StreamDataSourceCaps)
    Get
      Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.ReceiveData,
                                                     StreamDataSourceCaps.SendData,
                                                     StreamDataSourceCaps.Settings,
                                                     StreamDataSourceCaps.Single}
    End Get
  End Property

  Public Overrides Sub Close()
    ' Disconnect and Close each swallow their errors, so Close always ends with _clientSocket set
    ' to Nothing, whatever state the socket was in.
    Try
      logger.Info("Connection closing by command")
      _clientSocket.Disconnect(False)
    Catch e As Exception
    End Try
    Try
      _clientSocket?.Close()
    Catch
    End Try
    _clientSocket = Nothing
  End Sub

  Public Overrides Sub Open()
    Dim ars As TCPAsyncReceiveArgs
    Try
      SyncLock Me
        If IsConnected() Then Return

        _clientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        _clientSocket.Connect(_configuration.Host, _configuration.Port)


        Dim socketSession As New SocketSession(_clientSocket)
        ars = New TCPAsyncReceiveArgs With {.Session = socketSession}

        ' The session starts as Authenticating when either a login or a password is set, so the
        ' receive handler watches for prompts.
        If Not _configuration.Login.IsNullOrWhitespace OrElse Not _configuration.Password.IsNullOrWhitespace Then
          ars.Session.Status = DataSourceConnectionState.Authenticating
        Else
          ars.Session.Status = DataSourceConnectionState.Connected
        End If

        ' Starts the receive chain; each completion goes to AsyncReceive with ars, whose session
        ' carries the status chosen above.
        _clientSocket.BeginReceive(ars.data, 0, 4096, SocketFlags.None, AddressOf AsyncReceive, ars)

        SendRloginHeader()
      End SyncLock

      Logger.Info($"Connected to: {_configuration.Host}:{_configuration.Port}")
      MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(ars.Session.Status))
    Catch
      ' If connecting or sending the header throws, the socket reference is cleared so IsOpened
      ' reports False, and the exception is rethrown to the caller.
      _clientSocket = Nothing
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Writes the rlogin connection header: a zero byte, then the login as local user name, the login
  ''' again as remote user name and "network" as terminal type, each ended by a zero byte.
  ''' </summary>
  Private Sub SendRloginHeader()
    _clientSocket.Send({0})
    _clientSocket.Send(System.Text.Encoding.Default.GetBytes(_configuration.Login))
    _clientSocket.Send({0})
    _clientSocket.Send(System.Text.Encoding.Default.GetBytes(_configuration.Login))
    _clientSocket.Send({0})
    _clientSocket.Send(System.Text.Encoding.Default.GetBytes("network"))
    _clientSocket.Send({0})
  End Sub

  Private Sub AsyncReceive(iar As IAsyncResult)
    Dim ars As TCPAsyncReceiveArgs = DirectCast(iar.AsyncState, TCPAsyncReceiveArgs)
    Dim socketSession As SocketSession = ars.Session
    Dim receivedAmount As Integer = 0
    Dim socketError As SocketError = SocketError.Success

    ' With the SocketError out-parameter, most socket failures come back in socketError; an
    ' exception here, for example from a socket already closed, is treated as a lost connection.
    Try
      receivedAmount = socketSession.Socket.EndReceive(iar, socketError)
    Catch ex As Exception
      socketError = SocketError.SocketError
      ' A failure from a socket replaced by a newer one is ignored so it cannot tear down the
      ' current connection; the error is logged only while a socket is current.
      If _clientSocket IsNot Nothing AndAlso socketSession.Socket IsNot _clientSocket Then Return
      If _clientSocket IsNot Nothing Then
        Logger.[Error](ex.Message)
      End If
      _clientSocket = Nothing
      MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
      Return
    End Try

    ' A fresh args object gives the next read its own buffer, so ars.data stays intact while the
    ' bytes just received are copied out below.
    Dim arsNew = New TCPAsyncReceiveArgs With {.Session = socketSession}

    ' SocketError.Success is zero. Any other code, or a read of zero bytes, ends the session and
    ' raises Closed.
    If socketError <> 0 OrElse receivedAmount = 0 Then
      If _clientSocket IsNot Nothing AndAlso socketSession.Socket IsNot _clientSocket Then Return
      Logger.Debug($"Socket closed with error: {socketError}")
      Close()
      _clientSocket = Nothing
      MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
      Return
    End If

    'repeat receive
    socketSession.Socket.BeginReceive(arsNew.data, 0, 4096, SocketFlags.None, AddressOf AsyncReceive, arsNew)

    Dim ReceivedData() As Byte = ars.data.Take(receivedAmount).ToArray()

    Try
      If socketSession.Status = DataSourceConnectionState.Authenticating Then

        ' After 100 seconds in Authenticating, the session is treated as established without a
        ' login.
        If socketSession.Created.AddSeconds(100) < Date.Now Then
          ' The timeout is checked only when data arrives, so a server that sends nothing leaves
          ' the session Authenticating.
          Logger.Error("Authentication timeout. Assume no login required.")
          socketSession.Status = DataSourceConnectionState.Connected
          MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(socketSession.Status))
        Else
          ' Text accumulates across reads, so a prompt split over two packets, such as "Lo" then
          ' "gin:", still matches the default LoginRequest "ogin".
          socketSession.ReceivedString &= System.Text.Encoding.Default.GetString(ReceivedData)
          ' The login prompt is tested first, and the buffer is cleared after each match.
          ' Answering the login leaves the status Authenticating; only the password prompt
          ' switches it to Connected.
          If socketSession.ReceivedString.IndexOf(_configuration.LoginRequest, StringComparison.OrdinalIgnoreCase) >= 0 Then
            socketSession.ReceivedString = String.Empty
            logger.Debug("Sending login")
            ' Prompt answers are sent synchronously in UTF-8 with a carriage return, while the
            ' header uses the system default encoding.
            SendCommand(socketSession, _configuration.Login & vbCr)
          ElseIf socketSession.ReceivedString.IndexOf(_configuration.PasswordRequest, StringComparison.OrdinalIgnoreCase) >= 0 Then
            socketSession.ReceivedString = String.Empty
            socketSession.Status = DataSourceConnectionState.Connected
            Logger.Debug("Sending password")
            SendCommand(socketSession, _configuration.Password & vbCr)
            MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(socketSession.Status))
          End If
        End If
      End If

      MyBase.OnReceiveData(ars.Session, New DataSourceReceiveEventArgs(ReceivedData))
    Catch ex As Exception
      Logger.Exception(ex)
    End Try
  End Sub

  Public Overrides Sub Send(DataToSend() As Byte)
    Dim args = New SocketAsyncEventArgs()
    args.SetBuffer(DataToSend, 0, DataToSend.Length)
    AddHandler args.Completed, AddressOf AsyncSendCompleted

    ' SendAsync returns False when it finished synchronously, and then Completed is not raised, so
    ' the handler is called directly to report completion once.
    If Not _clientSocket.SendAsync(args) Then
      AsyncSendCompleted(_clientSocket, args)
    End If
  End Sub

  Private Shared Sub SendCommand(socketSession As SocketSession, text As String)
    Dim data = Encoding.UTF8.GetBytes(text)
    socketSession.Socket.Send(data)
  End Sub

  Private Sub AsyncSendCompleted(sender As Object, e As System.Net.Sockets.SocketAsyncEventArgs)
    MyBase.OnSendComplete(sender)
  End Sub

  Public Overrides Function IsOpened() As Boolean
    Return _clientSocket IsNot Nothing
  End Function

  ''' <summary>
  ''' Reconnects only when a socket exists, so a new host, port or credentials take effect at once;
  ''' a closed source picks them up on the next Open.
  ''' </summary>
  Private Sub ApplyConfiguration()
    If IsOpened() Then
      Close()
      Open()
    End If
  End Sub

  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        ' dispose managed state (managed objects)
        If _clientSocket IsNot Nothing Then
          Try
            _clientSocket.Close()
          Catch
          End Try
          _clientSocket = Nothing
        End If
      End If
      _configuration = Nothing
    End If
    Me.disposedValue = True
  End Sub

  ' Этот код добавлен редактором Visual Basic для правильной реализации шаблона высвобождаемого класса.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Не изменяйте этот код. Разместите код очистки выше.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Public Overrides ReadOnly Property ConfigurationType As Type
    Get
      Return _ConfigurationType
    End Get
  End Property
End Class

''' <summary>
''' LoginRequest and PasswordRequest are matched case-insensitively anywhere in the received text,
''' so "ogin" matches both "Login:" and "login:".
''' </summary>
<Serializable>
Public Class RLoginClientSourceSettings
  Public Property Host As String = "localhost"
  Public Property Port As Integer = 513
  Public Property Login As String = "admin"
  Public Property Password As String = String.Empty
  Public Property LoginRequest As String = "ogin"
  Public Property PasswordRequest As String = "assword"

  Public Overrides Function ToString() As String
    Return Serializer.ToXml(Me)
  End Function
End Class
