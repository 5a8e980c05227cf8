' Provides the shared base for call-record parsers: the host feeds raw byte chunks to ParseBlock,
' and results or failures leave through the NewCall, ParseError, StorageError and NotCdrDataBlock
' events. The base keeps the connection strings, the call writer, the active equipment id and that
' equipment's numbering plan, and stores per-equipment format settings as XML. The two buffered
' subclasses keep a byte or text buffer that only the equipment-change hook creates, so
' ActivePbxId must be set to a nonzero value before the first block arrives.
Option Strict On
Imports QuataRo.Shared.Logger
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.DatabaseModel
Imports Serializer = QuataRo.Shared.Extensions.Serializer

''' <summary>
''' Definisce un modulo passivo di analisi dei CDR
''' </summary>
Public MustInherit Class ParserBase
    Implements iPBXModule
    Implements IDisposable

#Region "Variabili protette"

    ''' <summary>
    ''' Replaced by a new CallsController each time ConnectionString is assigned; Close flushes it,
    ''' so it must be set before Close or Dispose runs.
    ''' </summary>
    Public DatabaseWriter As ICallsController

    Protected _equipmentId As Integer

    Protected _connectionString As String

    Protected _tariscopeConnectionString As String

    Protected _returnCall As Boolean

    ''' <summary>
    ''' Stays Nothing until ReadNumberingPlan runs; while Nothing, IsNumberInLocalPlan returns False
    ''' for every number.
    ''' </summary>
    Public EquipmentNumberingPlan As List(Of DNRange)

#End Region

#Region "Events"

    Public Event NewCall As iPBXModule.NewCallEventHandler Implements iPBXModule.NewCall

    Public Event NotCdrDataBlock As iPBXModule.NotCdrDataBlockEventHandler _
    Implements iPBXModule.NotCdrDataBlock

    Public Event ParseError As iPBXModule.ParseErrorEventHandler Implements iPBXModule.ParseError

    Public Event StorageError As iPBXModule.StorageErrorEventHandler Implements iPBXModule.StorageError

    ''' <summary>
    ''' The sender argument is ignored, so subscribers always see this parser as the sender.
    ''' </summary>
    Protected Friend Sub OnNewCall(sender As Object, e As NewCallEventArgs)
        RaiseEvent NewCall(Me, e)
    End Sub

    Protected Friend Sub OnParseError(sender As Object, e As ParserErrorEventArgs)
        RaiseEvent ParseError(Me, e)
    End Sub

    Protected Friend Sub OnStorageError(sender As Object, e As StorageErrorEventArgs)
        RaiseEvent StorageError(Me, e)
    End Sub

    Protected Friend Sub OnNotCdrDataBlock(sender As Object, e As NotCdrBlockDataEventArgs)
        RaiseEvent NotCdrDataBlock(Me, e)
    End Sub

#End Region

#Region "Proprietà e Metodi da implementare"

    Public MustOverride Sub ParseBlock(rawData() As Byte) Implements iPBXModule.ParseBlock

    Public MustOverride ReadOnly Property PBXName As String Implements iPBXModule.PBXName

    ''' <summary>
    ''' Runs only when ActivePbxId is given a different value, which is where the buffered
    ''' subclasses recreate their buffers.
    ''' </summary>
    Protected MustOverride Sub OnEquipmentChanged()

#End Region

#Region "IDisposable"

    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Close, and with it the writer flush, runs at most once and only from an explicit
        ' Dispose; the flag is set even when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean)
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Public methods"

    Public Overridable Property ActivePbxId As Integer Implements iPBXModule.ActivePbxId
        Get
            Return Me._equipmentId
        End Get
        Set(value As Integer)
            ' Assigning the current id again does nothing, so a buffered partial record survives;
            ' a new id resets parser state through OnEquipmentChanged.
            If Me._equipmentId <> value Then
                Me._equipmentId = value
                OnEquipmentChanged()
            End If
        End Set
    End Property

    Public Overridable Property ReturnCall As Boolean Implements iPBXModule.ReturnCall
        Get
            Return Me._returnCall
        End Get
        Set(value As Boolean)
            Me._returnCall = value
        End Set
    End Property

    Public Overridable Sub Close() Implements iPBXModule.Close
        DatabaseWriter.Flush()
    End Sub

    Public Property ConnectionString As String Implements iPBXModule.ConnectionString
        Get
            Return Me._connectionString
        End Get
        Set(value As String)
            Me._connectionString = value
            ' Each assignment builds a fresh writer bound to this parser and drops any writer set
            ' earlier.
            DatabaseWriter = New CallsController(ConnectionString, Me)
        End Set
    End Property

    Public Property TariscopeConnectionString As String Implements iPBXModule.TariscopeConnectionString
        Get
            Return Me._tariscopeConnectionString
        End Get
        Set(value As String)
            Me._tariscopeConnectionString = value
        End Set
    End Property

    Public Overridable Function CustomCommand(parameters As String()) As Object Implements iPBXModule.CustomCommand

        ' Only the first parameter selects the command, so an empty array throws; the
        ' file-extension query returns semicolon-separated patterns and any other command returns
        ' an empty string.
        Select Case parameters(0)
            Case ParserCommon.PARSERFILEEXTENSIONS
                Return "*.cdr;*.txt;*.log"
        End Select

        Return String.Empty

    End Function

    Public Overridable Function IsSupported(featureType As PbxParserFeature) As Boolean Implements iPBXModule.IsSupported

        Return False

    End Function

    Public Overridable Sub ShowCallDetails(id As Int64) Implements iPBXModule.ShowCallDetails

    End Sub
#End Region

#Region "Protected methods"

    Public Sub New()

    End Sub

    Public Sub New(connectionString As String)

        ' The same string serves as both the call database and the Tariscope connection; setting
        ' ConnectionString here also creates the writer.
        Me.ConnectionString = connectionString
        TariscopeConnectionString = connectionString

    End Sub

    Public Sub New(connectionString As String, databaseWriter As ICallsController)

        Me.ConnectionString = connectionString
        TariscopeConnectionString = connectionString
        ' Assigned after ConnectionString so the supplied writer replaces the one that setter
        ' builds.
        Me.DatabaseWriter = databaseWriter

    End Sub

    ''' <summary>
    ''' Serialises the settings object to XML and stores it as the configuration of the current
    ''' equipment; ReadCdrFormat reads it back.
    ''' </summary>
    Protected Sub SaveCdrFormat(Of T As {Class, New})(format As T)

        Using SQL = MSSQL.GetNewConnection(ConnectionString)

            PBXs.Instance(SQL).SetConfiguration(
                Me._equipmentId,
                Serializer.ToXml(format)
            )

        End Using

    End Sub

    Protected Function ReadCdrFormat(Of T As {Class, New})(defaultConfig As T) As T

        Using SQL = MSSQL.GetNewConnection(ConnectionString)

            ' Any failure while reading or deserialising yields the supplied default, so a missing
            ' or malformed stored configuration falls back instead of throwing.
            Try
                Return Serializer.FromXml(defaultConfig, PBXs.Instance(SQL).GetConfiguration(Me._equipmentId))
            Catch
                Return defaultConfig
            End Try

        End Using

    End Function

    Protected Sub ReadNumberingPlan()

        Using conn = MSSQL.GetNewConnection(Me._connectionString)
            Dim result = DNRanges.Instance(conn).Load(Me._equipmentId)

            ' Equipment with no stored ranges gets a single range from 100 to 9999, both ends
            ' included.
            If result.Count = 0 Then

                result.Add(New DNRange With {
                    .FromDN = 100,
                    .ToDN = 9999
                })

            End If

            EquipmentNumberingPlan = result
        End Using

    End Sub

    Protected Function IsNumberInLocalPlan(number As String) As Boolean

        Return IsNumberInPlan(number, EquipmentNumberingPlan)

    End Function


    Private Shared Function IsNumberInPlan(number As String, localPlans As List(Of DNRange)) As Boolean

        Try

            If number.IsNullOrWhiteSpace Then Return False

            ' The number must convert whole to Decimal: "205" gives 205, inside the default range,
            ' so True; "12" lies below it; "12A" fails conversion and the Catch returns False, as
            ' it does for a Nothing plan.
            Dim numberValue = CType(number, Decimal)

            Return localPlans.Any(Function(itm) numberValue >= itm.FromDN AndAlso numberValue <= itm.ToDN)

        Catch
            Return False

        End Try

    End Function

#End Region

End Class


#Region "Parserbase specialized in binary files reading"

Public MustInherit Class ParserBinaryBuffered
    Inherits ParserBase

#Region "Variabili protette"

    ''' <summary>
    ''' Buffer in cui viene accumulato il testo dell'ultima linea
    ''' </summary>
    Protected _internalBuffer As List(Of Byte)

#End Region

#Region "Metodi pubblici"

    Public Sub New()

    End Sub

    Public Sub New(ConnectionString As String)

        MyBase.New(ConnectionString)

    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)

        MyBase.New(ConnectionString, DatabaseWriter)

    End Sub

    Public Overrides Sub ParseBlock(RawData() As Byte)

        ' Bytes are appended before parsing so a record split across chunks can be completed;
        ' ReadBufferedRecords works on the whole accumulated buffer.
        _internalBuffer.AddRange(RawData)

        Try
            ReadBufferedRecords()
        Catch ex As Exception
            ' The error report carries only this chunk in hex, not the accumulated buffer, and the
            ' exception does not reach the caller.
            OnParseError(Me, New ParserErrorEventArgs(ex.ToString, NetworkConverter.GetHexString(RawData)))
        End Try

    End Sub

#End Region

#Region "Protected methods"

    Public MustOverride Overrides ReadOnly Property PBXName As String

    Protected Overrides Sub OnEquipmentChanged()

        ' Discards bytes pending from the previous equipment and starts with room for 1024 bytes.
        _internalBuffer = New List(Of Byte)(1024)

    End Sub

    Protected MustOverride Sub ReadBufferedRecords()

#End Region

End Class

Public MustInherit Class ParserTextStream
    Inherits ParserBase

#Region "Variabili protette"

    ''' <summary>
    ''' Buffer in cui viene accumulato il testo dell'ultima linea
    ''' </summary>
    Protected _internalBuffer As Text.StringBuilder

    Private _RecordDelimiter As String

#End Region

#Region "Metodi pubblici"

    Public Sub New()

        ' Defaults to carriage return as delimiter and the system default encoding; derived
        ' parsers may change either.
        RecordDelimiter = vbCr

        Encoding = System.Text.Encoding.Default

    End Sub

    Public Sub New(ConnectionString As String)

        MyBase.New(ConnectionString)

        RecordDelimiter = vbCr

        Encoding = System.Text.Encoding.Default

    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)

        MyBase.New(ConnectionString, DatabaseWriter)

        RecordDelimiter = vbCr

        Encoding = System.Text.Encoding.Default

    End Sub

    Protected Property RecordDelimiter As String
        Get
            Return _RecordDelimiter
        End Get
        Set(value As String)

            _RecordDelimiter = value

        End Set
    End Property

    Public Overrides Sub ParseBlock(RawData() As Byte)

        ' Every line-ending style is mapped to the delimiter, CrLf first so that pair yields one
        ' delimiter, not two; with the default vbCr, a chunk "C\r\nDE" becomes "C\rDE".
        Dim text = Encoding.GetString(RawData). _
            Replace(vbCrLf, RecordDelimiter). _
            Replace(vbLf, RecordDelimiter). _
            Replace(vbCr, RecordDelimiter)

        _internalBuffer.Append(text)

        ' The buffer is split only when this chunk brought a delimiter; otherwise the text just
        ' accumulates.
        If text.IndexOf(RecordDelimiter, StringComparison.Ordinal) >= 0 Then
            ' Split uses only the first character of RecordDelimiter. With "AB" already buffered
            ' and the chunk above, the pieces are "ABC" and "DE".
            Dim lines = _internalBuffer.ToString.Split(CType(RecordDelimiter, Char))

            ' All pieces but the last are complete rows, and consecutive delimiters give empty
            ' rows that still reach ParseRow. A failing row is logged and reported, and the loop
            ' goes on.
            For i = 0 To lines.Count - 2
                Try
                    ParseRow(lines(i))
                Catch e As Exception
                    Logger.Exception(e)
                    OnParseError(Me, New ParserErrorEventArgs(e.ToString(), lines(i)))
                End Try

            Next

            ' The buffer is reset to the trailing piece, "DE" in the example, which is empty when
            ' the chunk ended on a delimiter.
            _internalBuffer.Length = 0

            _internalBuffer.Append(lines.Last)
        End If

    End Sub


#End Region

#Region "Proprietà protette"

    Public Overridable Property Encoding As System.Text.Encoding

#End Region

#Region "Protected methods"

    Public MustOverride Overrides ReadOnly Property PBXName As String

    Protected Overrides Sub OnEquipmentChanged()

        _internalBuffer = New Text.StringBuilder()

    End Sub

    Protected MustOverride Sub ParseRow(RowText As String)

#End Region

End Class

#End Region
