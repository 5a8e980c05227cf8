Imports System.Xml.Serialization

<Serializable()>
Public Class TCXConfiguration

    ''' <summary>
    ''' The default is an empty string, not Nothing, so an unset pattern can be used without a null
    ''' check.
    ''' </summary>
    Private _AuthCodePattern As String = String.Empty
    ''' <summary>
    ''' Map of field containing AuthCode (TAF)
    ''' </summary>    
    <XmlElement>
    Public Property AuthCodePattern() As String
        Get
            Return _AuthCodePattern
        End Get
        Set
            _AuthCodePattern = Value
        End Set
    End Property

    ''' <summary>
    ''' The default is an empty string, not Nothing.
    ''' </summary>
    Private _voiceRecordingsPath As String = String.Empty
    ''' <summary>
    ''' Map of field containing path to voice recording
    ''' </summary>    
    <XmlElement>
    Public Property VoiceRecordingsPath() As String
        Get
            Return _voiceRecordingsPath
        End Get
        Set
            _voiceRecordingsPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The default format is two digits each for day, month, year, hour, minute and second, 12
    ''' characters in total.
    ''' </summary>
    Private _dateformat As String = "ddMMyyHHmmss"

    ''' <summary>
    ''' Map of field containing timestamp
    ''' </summary>    
    <XmlElement>
    Public Property DateFormat() As String
        Get
            Return _dateformat
        End Get
        Set
            _dateformat = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False when the element is absent.
    ''' </summary>
    Private _CorrectTimeZone As Boolean

    ''' <summary>
    ''' Correct timestamp
    ''' </summary>    
    <XmlElement>
    Public Property CorrectTimeZone() As Boolean
        Get
            Return _CorrectTimeZone
        End Get
        Set
            _CorrectTimeZone = Value
        End Set
    End Property

End Class
