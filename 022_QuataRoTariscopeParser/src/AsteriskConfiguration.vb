' Holds parser settings that XmlSerializer reads and writes: a list of external line patterns and
' four on/off switches for direction detection, caller ID use and swapping source with
' destination. Each public property is backed by a private field whose initializer sets the
' default, so an object built by new or by deserialization starts with three switches on and
' InvertSrcDest off.
Imports System.Xml.Serialization

''' <summary>
''' Settings of parser device
''' </summary>
<Serializable()>
Public Class AsteriskConfiguration

    ''' <summary>
    ''' Created with the object, so the getter returns an empty list rather than Nothing until the
    ''' setter replaces it.
    ''' </summary>
    Private m_ExternalLinePatterns As New List(Of String)

    <Xml.Serialization.XmlArray>
    <Xml.Serialization.XmlArrayItem>
    Public Property ExternalLinePatterns As List(Of String)
        Get
            Return m_ExternalLinePatterns
        End Get
        Set
            m_ExternalLinePatterns = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend, so XmlSerializer neither writes nor reads it, and every instance, including
    ''' deserialized ones, holds "accountcode".
    ''' </summary>
    Friend AccountCodeFieldName As String = "accountcode"

    Private m_AutoDirectionDetection As Boolean = True

    <XmlElement>
    Public Property AutoDirectionDetection As Boolean
        Get
            Return m_AutoDirectionDetection
        End Get
        Set
            m_AutoDirectionDetection = Value
        End Set
    End Property

    Private m_NumberPlanDirectionDetection As Boolean = True

    <XmlElement>
    Public Property NumberPlanDirectionDetection As Boolean
        Get
            Return m_NumberPlanDirectionDetection
        End Get
        Set
            m_NumberPlanDirectionDetection = Value
        End Set
    End Property

    Private m_UseClidAsOriginator As Boolean = True

    <XmlElement>
    Public Property UseClidAsOriginator As Boolean
        Get
            Return m_UseClidAsOriginator
        End Get
        Set
            m_UseClidAsOriginator = Value
        End Set
    End Property

    Private m_InvertSrcDest As Boolean = False

    <XmlElement>
    Public Property InvertSrcDest As Boolean
        Get
            Return m_InvertSrcDest
        End Get
        Set
            m_InvertSrcDest = Value
        End Set
    End Property

End Class
