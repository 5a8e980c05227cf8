Imports QuataRo.Shared.Extensions

''' <summary>
''' SSH connection settings with port 22 by default.
''' </summary>
<Serializable>
<Reflection.Obfuscation(Exclude:=True)>
Public Class SSHClientSourceSettings
    Public Property Host As String = "localhost"
    Public Property Port As Integer = 22
    Public Property Login As String = String.Empty
    Public Property [Password] As String = String.Empty
    ''' <summary>
    ''' AuthMethod holds an AuthMethodEnum value as a plain Integer, so the default 0 means
    ''' PasswordFix.
    ''' </summary>
    Public Property AuthMethod As Integer = AuthMethodEnum.PasswordFix

    ''' <summary>
    ''' ToString returns the Serializer.ToXml text of these settings, not a short display string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Serializer.ToXml(Me)
    End Function
End Class
