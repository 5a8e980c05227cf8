' A write-only Stream with no backing store. Each Write only raises DataWrite, so code that writes
' to any Stream can hand its bytes to a listener. Reading, seeking and sizing report no data.
Imports System.IO

Public Class InterceptedStream
    Inherits Stream

    Public Event DataWrite(ByVal array() As Byte, ByVal offset As Integer, ByVal count As Integer)

    Public Overrides Sub Write(ByVal array() As Byte, ByVal offset As Integer, ByVal count As Integer)
        ' With no handler attached the bytes are simply dropped, and Position is not advanced.
        RaiseEvent DataWrite(array, offset, count)
    End Sub

    Public Overrides Function Read(ByVal array() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        ' Returning 0 tells callers the stream is already at its end.
        Return 0
    End Function

    Public Overrides ReadOnly Property CanRead() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Flush()
    End Sub

    Public Overrides ReadOnly Property Length() As Long
        Get
            ' -1 is a marker rather than a real size.
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Holds only what callers assign; Write never changes it.
    ''' </summary>
    Dim _Position As Long
    Public Overrides Property Position() As Long
        Get
            Return _Position
        End Get
        Set(ByVal value As Long)
            _Position = value
        End Set
    End Property

    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
        ' Always -1 whatever offset and origin are given, matching CanSeek being False.
        Return -1
    End Function

    Public Overrides Sub SetLength(ByVal value As Long)
    End Sub
End Class
