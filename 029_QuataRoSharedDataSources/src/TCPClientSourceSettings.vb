' Holds the host, port and sign-in prompts of a TCP client source; ToString turns these settings
' into XML text.
Imports QuataRo.Shared.Extensions

<Serializable>
<Reflection.Obfuscation(Exclude:=True)>
Public Class TCPClientSourceSettings
    Public Property Host As String = "localhost"
    Public Property Port As Integer = 23
    ''' <summary>
    ''' An empty Login and Password skip the prompt handshake.
    ''' </summary>
    Public Property Login As String = String.Empty
    Public Property [Password] As String = String.Empty
    Public Property LoginRequest As String = "login"
    Public Property PasswordRequest As String = "password"

    Public Overrides Function ToString() As String
        ' Returns the XML serialization of the settings rather than a readable summary.
        Return Serializer.ToXml(Me)
    End Function
End Class
