' Carry the data of the parser events: a new call's id and content, a raw block that is not a call
' record, a storage failure's message and call hash, and a parse failure with its block. The
' parse-error and detected-parser arguments are read-only and set through their constructors.
Imports QuataRo.Tariscope.Common

#Region "Events arguments"

Public Class NewCallEventArgs
    Inherits EventArgs

    Public Id As Int64
    Public content As ReturnCall

End Class

Public Class NotCdrBlockDataEventArgs
    Inherits EventArgs

    Public InvalidBlock As Byte()

End Class

Public Class StorageErrorEventArgs
    Inherits EventArgs

    Public Message As String
    Public CallHash As String

End Class

Public Class ParserErrorEventArgs
    Inherits EventArgs

    Public ReadOnly Message As String
    Public ReadOnly Block As String

    Public Sub New(message As String, block As String)
        Me.Message = message
        Me.Block = block
    End Sub

End Class

Public Class ParserDetectedEventArgs
    Inherits EventArgs

    Public ReadOnly Parser As ParserBase

    Public Sub New(parser As ParserBase)
        Me.Parser = parser
    End Sub

End Class

#End Region
