Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports QuataRo.Shared.Extensions
Imports QuataRo.Shared.Logger
Imports Renci.SshNet
Imports System.Text
Imports Renci.SshNet.Common
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Stream data source that opens an interactive SSH shell through SSH.NET, raises every chunk of
''' shell output as a receive event and writes sent bytes straight into the shell. Configuration is
''' XML text parsed into SSHClientSourceSettings; assigning it while a connection exists closes and
''' reopens so the new values apply. Open builds the client from GetConnectionInfo, connects,
''' creates the shell stream and hooks ReadData to it. Close and Dispose both end in
''' DisposeConnection, which clears the client, so IsOpened only reports whether a client object
''' currently exists.
''' </summary>
Public Class SshClientSource
    Inherits StreamDataSource
    Implements IDisposable

    ''' <summary>
    ''' Replaced on every Configuration assignment and set to Nothing by Dispose, after which the
    ''' Configuration getter can no longer read it.
    ''' </summary>
    Private _configuration As SSHClientSourceSettings = Nothing
    Private _client As SshClient
    Private _stream As ShellStream
    Private _writer As StreamWriter


    Public Const DataSourceName As String = "SSH Client"
    Private disposedValue As Boolean

    Public Sub New()
        _configuration = New SSHClientSourceSettings()
    End Sub

    Private _ConfigurationType As Type = GetType(SSHClientSourceSettings)

    Public Overrides Property Configuration() As String
        Get
            Return _configuration.ToString()
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                ' Parse errors are not caught here, so they reach the caller. A null or empty
                ' string resets to defaults. In every case ApplyConfiguration then restarts a live
                ' connection.
                _configuration = Serializer.FromXml(Of SSHClientSourceSettings)(_configuration, value)
            Else
                _configuration = New SSHClientSourceSettings()
            End If
            ApplyConfiguration()
        End Set
    End Property

    Public Overrides ReadOnly Property InterfaceName() As String
        Get
            Return DataSourceName
        End Get
    End Property

    Public Overrides ReadOnly Property InterfaceDescription() As String
        Get
            Return My.Resources.Resources.SSHClient
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing because data travels only through the receive events and Send, never through
    ''' a stream handed to callers.
    ''' </summary>
    Public Overrides ReadOnly Property DataStream() As IO.Stream
        Get
            'no system stream here
            Return Nothing
        End Get
    End Property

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

    Public Overrides Sub Close()
        ' Disconnect failures are ignored, including the one when no client exists, so Close can
        ' be called at any time before DisposeConnection frees the resources.
        Try
            _client.Disconnect()
        Catch e As Exception
        End Try
        DisposeConnection()
    End Sub

    ''' <summary>
    ''' Releases writer, shell stream and client in that order, each in its own Try so that one
    ''' failure does not leave the rest alive. The DataReceived handler is removed before the stream
    ''' is disposed so ReadData stops firing. Clearing the fields makes IsOpened return False.
    ''' </summary>
    Private Sub DisposeConnection()
        Try
            If _writer IsNot Nothing Then _writer.Dispose()
        Catch
        End Try
        _writer = Nothing
        If _stream IsNot Nothing Then
            RemoveHandler _stream.DataReceived, AddressOf ReadData
            Try
                _stream.Dispose()
            Catch
            End Try
            _stream = Nothing
        End If
        Try
            If _client IsNot Nothing Then _client.Dispose()
        Catch
        End Try
        _client = Nothing
    End Sub

    Public Function GetConnectionInfo() As ConnectionInfo
        ' PasswordFix offers only plain password authentication. Every other method offers
        ' password first and keyboard-interactive second.
        If _configuration.AuthMethod = AuthMethodEnum.PasswordFix Then
            Return New ConnectionInfo(_configuration.Host, _configuration.Port, _configuration.Login, New AuthenticationMethod() {New PasswordAuthenticationMethod(_configuration.Login, _configuration.Password)})
        Else

            Dim kbd = New KeyboardInteractiveAuthenticationMethod(_configuration.Login)
            Dim pasw = New PasswordAuthenticationMethod(_configuration.Login, _configuration.Password)

            AddHandler kbd.AuthenticationPrompt, _
                Sub(sender As Object, e As AuthenticationPromptEventArgs)
                    ' Answers only prompts whose text contains "Password:" in any letter case; for
                    ' example "User password: " gets the configured password, and any other prompt
                    ' is left without a response.
                    For Each prompt In e.Prompts
                        If prompt.Request.IndexOf("Password:", StringComparison.InvariantCultureIgnoreCase) <> -1 Then
                            prompt.Response = _configuration.Password
                        End If
                    Next
                End Sub

            Return New ConnectionInfo(_configuration.Host, _configuration.Port, _configuration.Login, New AuthenticationMethod() {pasw, kbd})
        End If
    End Function

    Public Overrides Sub Open()
        Try
            _client = New SshClient(GetConnectionInfo())

            AddHandler _client.HostKeyReceived, Sub(sender As Object, e As Renci.SshNet.Common.HostKeyEventArgs)
                                                    'we accept all keys
                                                    e.CanTrust = True
                                                End Sub

            AddHandler _client.ErrorOccurred, Sub(sender As Object, e As Renci.SshNet.Common.ExceptionEventArgs)
                                                  Logger.Error(String.Format("Error connecting to: {0}:{1}: {2}", _configuration.Host, _configuration.Port, e.Exception.Message))
                                              End Sub

            _client.Connect()

            ' Nothing means no terminal modes are requested for the xterm shell created below.
            Dim terminalmodes As IDictionary(Of Renci.SshNet.Common.TerminalModes, UInteger) = Nothing

            'open stream
            _stream = _client.CreateShellStream("xterm", 80, 24, 800, 600, 0, terminalmodes)
            ' Hooked before the writer exists so that output the shell sends right after opening
            ' is not missed.
            AddHandler _stream.DataReceived, AddressOf ReadData

            _writer = New StreamWriter(_stream)
            ' AutoFlush pushes each write through at once. Send itself writes to the stream
            ' directly and does not use this writer.
            _writer.AutoFlush = True
            Logger.Info(String.Format("Connected to: {0}:{1}", _configuration.Host, _configuration.Port))
            ' Connected is raised only after connect, shell creation and handler setup have all
            ' succeeded.
            OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
        Catch
            ' A partly built connection is torn down, so IsOpened stays False, and the original
            ' exception is rethrown to the caller.
            DisposeConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Needs a prior successful Open, because _stream is Nothing otherwise. Flush makes the bytes
    ''' go out right away instead of waiting in the shell stream.
    ''' </summary>
    Public Overrides Sub Send(ByVal DataToSend() As Byte)
        _stream.Write(DataToSend, 0, DataToSend.Length)
        _stream.Flush()
    End Sub

    Private Sub AsyncSendCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        OnSendComplete(sender)
    End Sub

    Public Overrides Function IsOpened() As Boolean
        ' True from the moment Open creates the client until DisposeConnection runs. It does not
        ' check whether the SSH session is still alive.
        Return _client IsNot Nothing
    End Function

    Private Sub ApplyConfiguration()
        ' A source that is closed stays closed; only a live one is restarted with the new
        ' settings.
        If IsOpened() Then
            Close()
            Open()
        End If
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls do nothing. The connection is released only when disposing
        ' is True, but the settings are dropped in both cases.
        If Not disposedValue Then
            If disposing Then
                If _client IsNot Nothing Then
                    Try
                        _client.Disconnect()
                    Catch
                    End Try
                    DisposeConnection()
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


    Private Sub ReadData(sender As Object, e As ShellDataEventArgs)
        ' Raw bytes are forwarded first. The same bytes are then logged as UTF-8 text, so the
        ' logging has no effect on what listeners receive.
        OnReceiveData(sender, New DataSourceReceiveEventArgs(e.Data))

        Logger.Status(Encoding.UTF8.GetString(e.Data))
    End Sub

    Public Overrides ReadOnly Property ConfigurationType As Type
        Get
            Return _ConfigurationType
        End Get
    End Property


End Class
