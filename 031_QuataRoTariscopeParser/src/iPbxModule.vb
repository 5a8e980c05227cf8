' Declares the contract for a PBX-specific parser module: callers set connection strings and the
' active PBX id, feed raw bytes through ParseBlock, query IsSupported, and receive events for new
' calls, storage errors, parse errors and non-CDR blocks.
Imports QuataRo.Tariscope.Common

Public Interface iPBXModule

    ReadOnly Property PBXName As String

    Property ConnectionString As String

    'CDR Database
    Property TariscopeConnectionString As String

    Property ActivePbxId As Integer

    Property ReturnCall As Boolean

    Function IsSupported(featureType As PbxParserFeature) As Boolean

#Region "Events"
    Event NewCall(sender As Object, e As NewCallEventArgs)
    Event StorageError(sender As Object, e As StorageErrorEventArgs)
    Event ParseError(sender As Object, e As ParserErrorEventArgs)
    Event NotCdrDataBlock(sender As Object, e As NotCdrBlockDataEventArgs)

#End Region

    Sub Close()
    Sub ParseBlock(RawData As Byte())

    Sub ShowCallDetails(id As Long)

    Function CustomCommand(parameters() As String) As Object

End Interface
