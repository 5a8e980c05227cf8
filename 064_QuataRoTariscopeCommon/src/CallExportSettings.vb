' Holds the call-export configuration. Encrypt and Decrypt go through the base class and touch
' only DataSourceSettings, under the same name string both ways. DatabaseConnectionString is left
' out of XML serialization, so only ConnectionString is written.
Imports System.Data.Odbc
Imports System.Xml.Serialization

<Serializable, System.Reflection.Obfuscation(Exclude:=True)>
Public Class CallExportSettings
    Inherits ConfigurationBase(Of CallExportSettings)

    Public Overrides Sub Encrypt()
        Me.DataSourceSettings = Me.Encrypt(Me.DataSourceSettings, "DataSourceSettings")
    End Sub
    Public Overrides Sub Decrypt()
        Me.DataSourceSettings = Me.Decrypt(Me.DataSourceSettings, "DataSourceSettings")
    End Sub

    Public Property LogLevel As LogLevels = LogLevels.Warning

    Public Property DataSourceSettings() As String = ""
    Public Property DataSource() As String = "TCP Client"
    Public Property RPCUDPPort() As Integer = 40359
    Public Property AutoOpenDataSource() As Boolean = True

    Public Property LineDelimiter As String = vbCrLf
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' XmlIgnore keeps this value out of saved XML, so it is empty again after each load until code
    ''' sets it.
    ''' </summary>
    <XmlIgnore()>
    Public Property DatabaseConnectionString As String = String.Empty
    Public Property ScriptName As String = ""

    ''' <summary>
    ''' Items has no initializer, so it is Nothing until it is assigned or deserialized.
    ''' </summary>
    Public Property Items As List(Of CallItemExport)

End Class
