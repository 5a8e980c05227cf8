' Wraps a SerialPort as a stream data source. Setting Configuration parses XML into
' SerialSourceSettings and copies each value onto the port. Open and Close switch the port and
' raise the matching connection event, and the port's DataReceived event passes the bytes buffered
' at that moment to receivers. The port object is created with the instance and kept until
' Dispose.
Imports System.ComponentModel
Imports System.IO.Ports
Imports QuataRo.Shared.Extensions

Public Class SerialDataSource
  Inherits StreamDataSource
  Implements IDisposable
  Private _ConfigurationType As Type = GetType(SerialSourceSettings)
  ''' <summary>
  ''' Declared WithEvents so serial_DataReceived is attached through its Handles clause.
  ''' </summary>
  Private WithEvents _serialPort As New SerialPort
  Private _configuration As SerialSourceSettings
  Public Const DataSourceName As String = "Serial port"
  Private disposedValue As Boolean
  Public Sub New()
    _configuration = New SerialSourceSettings()
  End Sub

  Public Overrides Property Configuration As String
    Get
      Return _configuration.ToString
    End Get
    Set(ByVal value As String)
      Try
        ' If parsing throws, the previous settings stay. An empty value, which the base class
        ' sets while constructing, is ignored; any other error is passed on to the caller.
        _configuration = Serializer.FromXml(Of SerialSourceSettings)(_configuration, value)
        ApplyConfiguration()
      Catch ex As Exception
        If Not String.IsNullOrEmpty(value) Then Throw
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
      Return My.Resources.Resources.SerialPort
    End Get
  End Property

  Public Overrides ReadOnly Property DataStream As IO.Stream
    Get
      ' SerialPort gives out BaseStream only while the port is open.
      Return _serialPort.BaseStream
    End Get
  End Property

  Public Overrides ReadOnly Property Capabilities() As List(Of StreamDataSourceCaps)
    Get
      Return New List(Of StreamDataSourceCaps) From {StreamDataSourceCaps.ReceiveData, StreamDataSourceCaps.SendData, StreamDataSourceCaps.Settings, StreamDataSourceCaps.Single}
    End Get
  End Property

  Public Overrides Sub Close()
    ' Closed is raised even when the port was not open.
    _serialPort.Close()
    MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Closed))
  End Sub

  Public Overrides Sub Open()
    ' If opening throws, no Connected event is raised.
    _serialPort.Open()
    MyBase.OnConnectionChanged(Me, New DataSourceConnectionEventArgs(DataSourceConnectionState.Connected))
  End Sub

  Public Overrides Function IsOpened() As Boolean
    Return _serialPort.IsOpen
  End Function

  Private Sub ApplyConfiguration()
    ' Runs whether or not the port is open; SerialPort refuses a PortName change on an open port,
    ' and that exception reaches the Configuration setter, which passes it on.
    _serialPort.BaudRate = _configuration.BaudRate
    _serialPort.PortName = _configuration.PortName
    _serialPort.DataBits = _configuration.DataBits
    _serialPort.StopBits = _configuration.StopBits
    _serialPort.Parity = _configuration.Parity
    _serialPort.Handshake = _configuration.Handshaking
    ' DTR is always raised. RTS is raised unless Handshaking already controls it.
    _serialPort.DtrEnable = True
    If _configuration.Handshaking <> IO.Ports.Handshake.RequestToSend AndAlso _configuration.Handshaking <> IO.Ports.Handshake.RequestToSendXOnXOff Then
      _serialPort.RtsEnable = True
    End If
    _serialPort.DiscardNull = _configuration.DiscardNull
    ' Zero turns off SerialPort's replacement of bytes that fail the parity check.
    _serialPort.ParityReplace = 0
  End Sub

  Private Sub serial_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles _serialPort.DataReceived
    Dim port = DirectCast(sender, SerialPort)
    ' Reads exactly what is buffered when the event fires: with 5 bytes waiting the array has 5
    ' elements, and with none it is empty and still passed on. SerialPort raises this event on its
    ' own thread, not the caller's.
    Dim bytesAvailable As Integer = port.BytesToRead
    Dim data = New Byte(bytesAvailable - 1) {}
    port.Read(data, 0, bytesAvailable)
    MyBase.OnReceiveData(sender, New DataSourceReceiveEventArgs(data))
  End Sub

  ''' <summary>
  ''' Disposes the port and clears the settings; afterwards _serialPort is Nothing, so the other
  ''' members cannot be used.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        ' dispose managed state (managed objects)
        If _serialPort IsNot Nothing Then
          _serialPort.Dispose()
          _serialPort = Nothing
        End If
      End If
      _configuration = Nothing
    End If
    Me.disposedValue = True
  End Sub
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
''' Public fields are written to and read from XML by Serializer. The defaults describe COM1 at 9600
''' baud with 8 data bits, no parity, one stop bit and no handshaking.
''' </summary>
<Serializable(), Reflection.Obfuscation(Exclude:=True)>
Public Class SerialSourceSettings
  Public PortName As String = "COM1"
  Public BaudRate As Integer = 9600
  Public DataBits As Integer = 8
  Public StopBits As StopBits = StopBits.One
  Public Parity As Parity = Parity.None
  Public Handshaking As Handshake = IO.Ports.Handshake.None
  Public DiscardNull As Boolean = False

  Public Overrides Function ToString() As String
    Return Serializer.ToXml(Me)
  End Function
End Class
