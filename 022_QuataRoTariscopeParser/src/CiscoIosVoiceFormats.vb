''' <summary>
''' Gathers lowercase codec and mode names as string constants, so code that matches these values
''' compares against one shared spelling. The class has no state or methods; Voice and None sit
''' apart from the codec names.
''' </summary>
Public Class CiscoIosVoiceFormats
    Public Const G729r8 As String = "g729r8"
    Public Const G729br8 As String = "g729br8"
    Public Const G729ar8 As String = "g729ar8"
    Public Const G729abr8 As String = "g729abr8"
    Public Const G726r16 As String = "g726r16"
    Public Const G726r24 As String = "g726r24"
    Public Const G726r32 As String = "g726r32"
    Public Const G711alaw As String = "g711alaw"
    Public Const G711ulaw As String = "g711ulaw"
    Public Const G728 As String = "g728"
    Public Const G723r63 As String = "g723r63"
    Public Const G723r53 As String = "g723r53"
    Public Const G723ar63 As String = "g723ar63"
    Public Const G723ar53 As String = "g723ar53"
    Public Const ClearChannel As String = "clear-channel"
    Public Const Gsm As String = "gsm"
    Public Const Gsmfr As String = "gsmfr"
    Public Const Gsmefr As String = "gsmefr"
    Public Const Transparent As String = "transparent"
    Public Const NoUpspeed As String = "no-upspeed"

    Public Const Voice As String = "voice"
    Public Const None As String = "none"
End Class
