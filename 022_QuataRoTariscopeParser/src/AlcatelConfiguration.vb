Imports System.Xml.Serialization

''' <summary>
''' Settings of parser device
''' </summary>
<Serializable()>
Public Class AlcatelConfiguration
    ''' <summary>
    ''' Unlike the other settings, DateFormat has no default and stays Nothing until set.
    ''' </summary>
    Public Property DateFormat() As String
        Get
            Return _dateFormat
        End Get
        Set
            _dateFormat = Value
        End Set
    End Property

    Private _dateFormat As String

    ''' <summary>
    ''' Will the tarif be transfer on the actual line?
    ''' </summary>    
    <XmlElement>
    Public Property TariffTransferOnActualSpeaker As Boolean = False

    ''' <summary>
    ''' Will the duration be calculate to the duration info ?
    ''' </summary>    
    <XmlElement>
    Public Property AdvanceDurationInfo As Boolean = False

End Class
