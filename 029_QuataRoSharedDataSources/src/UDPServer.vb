' Listens for UDP datagrams on a configured port and raises OnReceiveData for each non-empty one,
' appending CR LF when AddCrLf is set. Open binds the socket and starts a receive chain in which
' each completion re-arms BeginReceive with a fresh buffer before forwarding its datagram. Close
' drops the socket, which ends the chain. Send does nothing, and Capabilities does not list
' SendData. Setting Configuration while open reopens the socket on the new port.
Imports System.Net
Imports System.Net.Sockets
Imports QuataRo.Shared.Extensions

Public Class UDPServerSource
    Inherits StreamDataSource
    Implements IDisposable

    Private _configuration As UDPServerSourceSettings = Nothing
    Private _server As Socket
    Private crlf() As Byte = New Byte() {&HD, &HA}
    Public Sub New()
        _configuration = New UDPServerSourceSettings
    End Sub
    Public Overrides Property Configuration As String
        Get
            Return _configuration.ToString
        End Get
        Set(value As String)
            Try

                ' An empty value resets to the defaults. A parse failure keeps the old settings;
                ' a port that cannot be bound is logged.
                _configuration = If(String.IsNullOrEmpty(value), New UDPServerSourceSettings, _configuration.FromXml(value))
                ApplyConfiguration()
            Catch ex As SocketException
                ' A bind failure rethrown by Open lands here. Any other exception is swallowed
                ' without logging.
                Global.Logger.Status(String.Format("Could not listen on port {0}: {1}", _configuration.Port, ex.Message))
            Catch
            End Try
        End Set
    End Property

    Public Overrides ReadOnly Property InterfaceName As String
        Get
            Return "UDP"
        End Get
    End Property
    Public Overrides ReadOnly Property InterfaceDescription As String
        Get
            Return My.Resources.Resources.UDPServer
        End Get
    End Property

    Public Overrides ReadOnly Property DataStream As IO.Stream
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Capabilities As List(Of StreamDataSourceCaps)
        Get
            Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.HasCloseMethod, StreamDataSourceCaps.HasOpenMethod, StreamDataSourceCaps.OpenNeededBeforeSend}
        End Get
    End Property
    Public Overrides Function IsOpened() As Boolean
        Return _server IsNot Nothing
    End Function
    Public Overrides Sub Close()
        ' Expects an open socket, because _server is used without a check. ApplyConfiguration
        ' checks IsOpened before calling this.
        _server.Close()
        _server = Nothing
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
    End Sub

    Public Overrides Sub Open()
        _server = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Dim endpoint As New IPEndPoint(IPAddress.Any, _configuration.Port)
        Try
            _server.Bind(endpoint)
        Catch
            ' Resets _server so IsOpened stays false after a failed bind, then rethrows the error
            ' to the caller.
            _server.Close()
            _server = Nothing
            Throw
        End Try
        Global.Logger.Status("Listening for incoming packets on port: {0}", _configuration.Port)

        Dim args As New UDPAsyncReceiveArgs

        _server.BeginReceive(args.data, 0, UDPAsyncReceiveArgs.size, SocketFlags.None, AddressOf AsyncReceive, args)
        OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
    End Sub

    Public Overrides Sub Send(DataToSend() As Byte)
    End Sub

    Private Sub AsyncReceive(iar As IAsyncResult)
        Dim args = CType(iar.AsyncState, UDPAsyncReceiveArgs)
        Dim BytesReceived = 0
        ' Takes a local copy of the shared field; Nothing means Close has already run, so the
        ' chain stops.
        Dim server = _server
        If server Is Nothing Then Return
        Try
            ' A socket error leaves the count at 0; other exceptions, for example after Close, end receiving.
            BytesReceived = server.EndReceive(iar)
        Catch ex As SocketException
            Global.Logger.Status("UDP receive error: {0}", ex.Message)
        Catch
            Return
        End Try

        Try
            Dim NextArgs = New UDPAsyncReceiveArgs
            ' Reads into a new buffer, so args.data still holds this datagram while it is
            ' forwarded below.
            server.BeginReceive(NextArgs.data, 0, UDPAsyncReceiveArgs.size, SocketFlags.None, AddressOf AsyncReceive, NextArgs)
        Catch ex As ObjectDisposedException
            Return
        End Try

        ' A zero count, from an error or an empty datagram, forwards nothing.
        If BytesReceived <> 0 Then
            Dim Data = args.data.Take(BytesReceived)
            ' For example, a 3-byte datagram is forwarded as 5 bytes, ending in 0D 0A.
            If _configuration.AddCrLf Then Data = Data.Concat(crlf)

            OnReceiveData(Me, New DataSourceReceiveEventArgs(Data.ToArray()))
        End If
    End Sub
    Private Sub AsyncSendCompleted(sender As Object, e As SocketAsyncEventArgs)
        OnSendComplete(sender)
    End Sub
    Private Sub ApplyConfiguration()
        If IsOpened() Then
            Close()
            Open()
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean    ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Closes the socket directly, so unlike Close, no Closed event is raised.
                If _server IsNot Nothing Then
                    _server.Close()
                    _server = Nothing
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

    Private _ConfigurationType As Type = GetType(UDPServerSourceSettings)
    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return _ConfigurationType
        End Get
    End Property
End Class

Friend Class UDPAsyncReceiveArgs
    ''' <summary>
    ''' The inclusive bound gives size + 1 bytes; each receive reads at most size bytes.
    ''' </summary>
    Public data(UDPAsyncReceiveArgs.size) As Byte
    Public Const size As Integer = 64000
End Class

<Serializable>
<Reflection.Obfuscation(Exclude:=True)>
Public Class UDPServerSourceSettings
    ''' <summary>
    ''' Port 514 and AddCrLf True are the defaults that an empty Configuration string restores.
    ''' </summary>
    Public Property Port As Integer = 514
    Public Property AddCrLf As Boolean = True
    Public Overrides Function ToString() As String
        Return Serializer.ToXml(Me)
    End Function
End Class
