' Defines the abstract base for data sources that exchange bytes with external software, along
' with the event argument types it raises. Subclasses must supply a name and a configuration type,
' and can override Open, Close, State, IsOpened and DataStream. The base defaults report an
' unknown state, not opened, no capabilities and no stream. Text passed to Send is turned into
' bytes, UTF-8 unless another encoding is given, and written to DataStream. A subclass must
' therefore expose a writable stream before anything is sent. Listeners hear about received data,
' errors, state changes and other notices only when a subclass calls the protected On helpers.
Imports System.Text

''' <summary>
''' Interface commune aux interface de communication avec des logiciels tiers.
''' </summary>
Public MustInherit Class StreamDataSource
    ''' <summary>
    ''' Nom de l'interface
    ''' </summary>
    Public MustOverride ReadOnly Property InterfaceName As String

    ''' <summary>
    ''' Description de l'interface
    ''' </summary>
    Public Overridable ReadOnly Property InterfaceDescription As String
        Get
            ' The description falls back to the name, and ToString returns this value.
            Return InterfaceName
        End Get
    End Property

    ''' <summary>
    ''' Configuration de la source de données (appeler avant l'ouverture)
    ''' </summary>
    Public Overridable Property Configuration As String = String.Empty

    ''' <summary>
    ''' Abstract, so every subclass must name a type; nothing in this base reads it.
    ''' </summary>
    Public MustOverride ReadOnly Property ConfigurationType As Type

    ''' <summary>
    ''' Etat de la connexion à la source de données
    ''' </summary>
    Public Overridable ReadOnly Property State() As DataSourceConnectionState
        Get
            Return DataSourceConnectionState.Unknown
        End Get
    End Property

    ''' <summary>
    ''' Liste des capacités prises en charge par l'interface
    ''' </summary>
    Public Overridable ReadOnly Property Capabilities() As List(Of StreamDataSourceCaps)
        Get
            ' A new empty list is built on every read, so items a caller adds to it are not kept.
            Return New List(Of StreamDataSourceCaps)
        End Get
    End Property

    Public Overridable ReadOnly Property DataStream As IO.Stream
        Get
            ' With this default, Send throws NullReferenceException unless a subclass overrides
            ' DataStream.
            Return Nothing
        End Get
    End Property

    Public Overridable Function IsOpened() As Boolean
        Return False
    End Function

    Public Overridable Function IsConnected() As Boolean
        ' Connected is treated as equal to opened unless a subclass overrides this.
        Return Me.IsOpened
    End Function

    Public Overridable Sub Open()

    End Sub

    Public Overridable Sub Close()

    End Sub

    Public Overridable Sub Send(StrToSend As String)
        ' UTF-8 is the default, so a string such as "é" is written as two bytes.
        Send(StrToSend, Text.Encoding.UTF8)
    End Sub

    Public Overridable Sub Send(StrToSend As String, Encoding As System.Text.Encoding)
        ' Every overload funnels into the byte overload, so overriding that one changes how all
        ' sends behave.
        Send(Encoding.GetBytes(StrToSend))
    End Sub

    Public Overridable Sub Send(DataToSend As Byte())
        ' Writes the whole array in one synchronous call and does not raise SendComplete; a null
        ' array throws.
        DataStream.Write(DataToSend, 0, DataToSend.Length)
    End Sub

    Public Event ConnectionChanged(sender As Object, e As DataSourceConnectionEventArgs)
    ''' <summary>
    ''' The sender is passed explicitly, so a subclass can report another object as the source.
    ''' </summary>
    Protected Sub OnConnectionChanged(sender As Object, e As DataSourceConnectionEventArgs)
        RaiseEvent ConnectionChanged(sender, e)
    End Sub

    Public Event [Error](sender As Object, e As DataSourceMessageEventArgs)
    Protected Sub OnError(sender As Object, e As DataSourceMessageEventArgs)
        RaiseEvent [Error](sender, e)
    End Sub

    Public Event ReceiveData(sender As Object, e As DataSourceReceiveEventArgs)
    Protected Sub OnReceiveData(sender As Object, e As DataSourceReceiveEventArgs)
        RaiseEvent ReceiveData(sender, e)
    End Sub

    Public Event SendComplete(sender As Object)
    Protected Sub OnSendComplete(sender As Object)
        RaiseEvent SendComplete(sender)
    End Sub

    Public Event Message(sender As Object, e As DataSourceMessageEventArgs)
    Protected Sub OnMessage(sender As Object, e As DataSourceMessageEventArgs)
        RaiseEvent Message(sender, e)
    End Sub

    Public Event Custom(sender As Object, e As DataSourceCustomEventArgs)
    Protected Sub OnCustom(sender As Object, e As DataSourceCustomEventArgs)
        RaiseEvent Custom(sender, e)
    End Sub

    Public Event SaveConfiguration(sender As Object, e As EventArgs)
    Protected Sub OnSaveConfiguration(sender As Object, e As EventArgs)
        RaiseEvent SaveConfiguration(sender, e)
    End Sub

    Public Sub New()

    End Sub

    Overrides Function ToString() As String
        Return InterfaceDescription
    End Function
End Class

Public Class DataSourceConnectionEventArgs
    Inherits EventArgs

    Public Property NewState As DataSourceConnectionState
    Public Sub New(newState As DataSourceConnectionState)
        Me.NewState = newState
    End Sub
End Class

Public Class DataSourceMessageEventArgs
    Inherits EventArgs

    Public Sub New()

    End Sub

    Public Sub New(Text As String)
        Me.Text = Text
    End Sub

    Public Property Text As String
End Class

Public Class DataSourceCustomEventArgs
    Inherits EventArgs
    Public Property EventType As String
    Public Property EventData As Object
    ''' <summary>
    ''' Handlers receive the same args instance, so setting this lets a handler hand a result back
    ''' to the code that raised Custom.
    ''' </summary>
    Public Property [ReturnValue] As Object
End Class

Public Class DataSourceReceiveEventArgs
    Inherits EventArgs

    Public Sub New()

    End Sub

    Public Sub New(buffer As Byte())
        Data = buffer
    End Sub

    Public Sub New(strdata As String, Optional encoding As Encoding = Nothing)
        ' A Nothing encoding means UTF-8, matching the default of Send; a Nothing string makes
        ' GetBytes throw.
        Data = If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8).GetBytes(strdata)
    End Sub

    Public Property Data As Byte()
End Class
