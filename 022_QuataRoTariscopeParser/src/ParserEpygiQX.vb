Imports System.IO
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Extensions.Csv
Imports QuataRo.Tariscope.Common

''' <summary>
''' Reads the exchange's CSV export. A header row sets the column positions, and data rows are
''' read by header name rather than by fixed position.
''' </summary>
Public Class ParserEpygiQX
    Inherits ParserTextStream

    Private Const PBX_NAME As String = "Epygi QX1000"

    Public Sub New()
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New(ByVal ConnectionString As String, ByVal DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' Only ExtensionsCount is added here. Every other feature is answered by the base reader.
    ''' </summary>
    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean

        Select Case featureType

            Case PbxParserFeature.ExtensionsCount
                Return True

            Case Else
                Return MyBase.IsSupported(featureType)

        End Select

    End Function

    Public Overrides Function CustomCommand(parameters() As String) As Object
        Dim result As Object

        Select Case parameters(0)
            Case "EQUIPMENT"
                result = PBX_NAME
            Case "PREFERREDSOURCE"
                result = "FTP Server"
            Case Else
                result = MyBase.CustomCommand(parameters)

        End Select

        Return result
    End Function

    ''' <summary>
    ''' Maps each header name to its field index. It stays empty until a header row is seen, and
    ''' a later header row replaces it.
    ''' </summary>
    Private Columns As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    Protected Overrides Sub ParseRow(ByVal row As String)

        ' Rows under 200 characters are dropped without error. A header row has to pass this
        ' length check too.
        If StringExtension.IsNullOrWhitespace(row) OrElse row.Length < 200 Then Return

        Dim fields As String() = MyExtensions.CsvSplit(row, ","c)

        ' A row counts as the header only if it has more than 50 fields and its first field is
        ' "Call Type". If a header name repeats, the last index wins.
        If fields.Count > 50 AndAlso fields(0) = "Call Type" Then
            Columns = New Dictionary(Of String, Integer)
            Dim r = 0
            For Each f In fields
                Columns(f) = r
                r = r + 1
            Next
            Return
        End If

        ' Data rows that arrive before any header are skipped.
        If Columns.Any() = False Then Return

        ' Call Type
        ' Call Start Time
        ' Call Setup Time (sec.)
        ' Call Duration (sec.)
        ' Total Call Time (sec.)
        ' Calling Phone
        ' Calling Phone Type
        ' Calling Phone User
        ' Called Phone
        ' Called Phone Type
        ' Called Phone User
        ' Gateway(Calling)
        ' Gateway(Called)
        ' Call Category
        ' Call Type Original
        ' Originated(Calling) VoIP
        ' Originated(Called) Switched
        ' Terminator
        ' Seized Trunk
        ' Seized Trunk Member
        ' First Caller EID
        ' First Caller Name
        ' Other Call Details
        ' Network Details
        ' LD Carrier
        ' Fax Status
        ' AON
        ' Random Call ID
        ' Account ID
        ' First Caller Extension Priv.
        ' Location
        ' Call End Time
        ' Postdial Time (sec.)
        ' Queue Wait Time (sec.)
        ' Redirecting Party
        ' Last Redirecting Party
        ' Original Dialed Number
        ' Calling Device Name
        ' CTR(Called Device Name)
        ' OAD
        ' DDI
        ' Received DID
        ' LD Area Code
        ' LD Country Code
        ' Dialed Number
        ' Call Info(Call Path)
        ' CLID
        ' DNIS
        ' Codec(Calling-Called)
        ' Calling Volume (Down-Up)
        ' Called Volume (Down-Up)
        ' Calling Echo Cancellation
        ' Called Echo Cancellation
        ' SRTP Calling Success (Mark)
        ' SRTP Calling Success (Auth)
        ' SRTP Called Success (Mark)
        ' SRTP Called Success (Auth)
        ' RTP Invalid Calling Port
        ' RTP Wrong Calling Key
        ' RTP Invalid Length
        ' RTP Caller Source Change
        ' CDR Record Error
        ' RTP Address Info (src to dst)
        ' RTCP Avg. Packet Loss (Down-Up)
        ' RTCP Avg. Rx. Jitter (sec. Down-Up)
        ' RTCP Avg. TX. Jitter (sec. Down-Up)
        ' RTCP Avg. Round-Trip Delay (sec. Down-Up)
        ' Call Type(SC / HC / UC / MC)
        ' SC Registered IP
        ' HC Local Internal/External/UM Number(IP)
        ' HC Local Server Number(I / UM)
        ' UC Registered IP(Calling), UC Registered IP (Called)
        ' MC Conference ID, MC Local Number(Calling), Account Type(Calling), MC Registered IP(Calling), MC Local Number(Called), Account Type (Called), MC Registered IP (Called)
        ' QX1K IPPhone source(Linked Registered IP)

        Dim callingPhone = fields(Columns("Calling Phone"))
        ' A header missing one of these names throws KeyNotFoundException. A row with fewer
        ' fields than the header throws IndexOutOfRangeException.
        Dim callingPhoneType = fields(Columns("Calling Phone Type"))
        Dim calledPhone = fields(Columns("Called Phone"))
        Dim calledPhoneType = fields(Columns("Called Phone Type"))
        Dim callType = fields(Columns("Call Type"))
        Dim callTime = fields(Columns("Call Start Time"))
        Dim duration = fields(Columns("Call Duration (sec.)"))
        Dim otherDetails1 = fields(Columns("Other Call Details"))
        Dim otherDetails2 = fields(Columns("Network Details"))
        Dim item As CallItem = DatabaseWriter.CreateCall()

        ' Expects a value such as "05-Mar-2021 14:07:09" with an English month abbreviation.
        ' Any other form throws FormatException.
        item.CallDateTime = DateTime.ParseExact(callTime, "dd-MMM-yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' CInt parses in the current culture and rounds to even, so "12.5" becomes 12.
        ' Non-numeric text throws.
        item.CallDurationSeconds = CInt(duration)

        ' SC leaves RecordType and TerminateReason as CreateCall set them. Any call type other
        ' than SC, UC or MC throws, and that row is not saved.
        Select Case callType
            Case "SC"

            Case "UC"
                item.RecordType = RecordTypeEnum.Regular
                item.TerminateReason = EnumTerminateReason.NormalCallClearing

            Case "MC"
                item.RecordType = RecordTypeEnum.Regular
                item.TerminateReason = EnumTerminateReason.NonSelectedUserClearing

            Case Else
                Throw New Exception()
        End Select

        Dim DecodedOriginator = DecodedNumber.DecodePhoneNumber(callingPhoneType, callingPhone)
        Dim DecodedTerminator = DecodedNumber.DecodePhoneNumber(calledPhoneType, calledPhone)

        ' When the number decodes to a gateway, the gateway becomes the originator and the
        ' decoded number goes to CLID.
        If StringExtension.IsNullOrEmpty(DecodedOriginator.Gateway) Then
            item.Originator = DecodedOriginator.Number
        Else
            item.Originator = ParserCommon.FormatGateway(DecodedOriginator.Gateway)
            item.CLID = DecodedOriginator.Number
        End If

        ' Keeps the raw field whatever the decoding produced.
        item.OriginatorAux = callingPhone

        ' Same split for the called side: gateway as terminator, number as Dialnumber.
        If StringExtension.IsNullOrEmpty(DecodedTerminator.Gateway) Then
            item.Terminator = DecodedTerminator.Number
        Else
            item.Terminator = ParserCommon.FormatGateway(DecodedTerminator.Gateway)
            item.Dialnumber = DecodedTerminator.Number
        End If

        item.TerminatorAux = calledPhone

        ' Must run after Originator and Terminator are set, because formatting a gateway
        ' changes what IsExternal sees.
        item.DetectCallDirection(ParserCommon.IsExternal(item.Originator), ParserCommon.IsExternal(item.Terminator))
        ' Not awaited, so the row ends without waiting for the save.
        DatabaseWriter.SaveAsync(item)


    End Sub

End Class
