' Turns delimited OpenScape call-detail rows into CallItem records and hands them to
' DatabaseWriter. ParseRow splits each row on the configured delimiter and picks a layout:
' ParseV3Row when the first two fields read as a date and time, ParseV5_V9Row otherwise.
' ParseV5_V9Row sets the direction through GetDirection and IsIPAddress and converts its
' timestamps with GetDateTime. OnEquipmentChanged must run before any row is parsed, because the
' delimiter and the time-zone switch both come from _cdrFormat. With Option Compare Text, every
' string "=" in the class, such as "00000000", "901" or "EQUIPMENT", ignores case.
Option Compare Text

Imports QuataRo.Shared.Csv
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DatabaseModel
Imports QuataRo.Tariscope.DatabaseModel.Controllers
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports VBExtensions = QuataRo.Shared.Extensions.Extensions

Public Class ParserOpenScape
    Inherits ParserTextStream

    Private Const DETAILSTABLENAME As String = "CallsOpenScape"
    Private Const PBX_NAME As String = "Unify OpenScape"
    ''' <summary>
    ''' Puts the day before the month and allows one fractional digit. GetDateTime cuts the last
    ''' five characters of a value before matching it against this pattern.
    ''' </summary>
    Private Const DT_FORMAT_TZ As String = "yyyy-dd-MM'T'HH:mm:ss.f"
    ''' <summary>
    ''' Stays Nothing until OnEquipmentChanged runs. ParseRow reads CSVDelimiter from it and
    ''' GetDateTime reads RespectTimeZone.
    ''' </summary>
    Public _cdrFormat As OpenScapeConfiguration

    ''' <summary>
    ''' Every constructor sets this. It is read once, so a later change in the local UTC
    ''' offset is not picked up.
    ''' </summary>
    Dim Offset As TimeSpan

    Public Sub New()
        Offset = TimeZoneInfo.Local.GetUtcOffset(DateTime.UtcNow)
    End Sub
    Public Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
        Offset = TimeZoneInfo.Local.GetUtcOffset(DateTime.UtcNow)
    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
        Offset = TimeZoneInfo.Local.GetUtcOffset(DateTime.UtcNow)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' Claims four features itself and leaves every other feature to the base class.
    ''' </summary>
    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.TranslatePBXCompatibility,
                PbxParserFeature.CallTypeIncoming,
                PbxParserFeature.ImportCallFromExporterSBC,
                PbxParserFeature.ResetRecordsCacheOnNewLinkDetected
                Return True

            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    ''' <summary>
    ''' Only parameters(0) is examined, so the array must have at least one element. Any other
    ''' command goes to the base class.
    ''' </summary>
    Public Overrides Function CustomCommand(parameters() As String) As Object
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Office V3 MX/LX, Voice V5-V9"
            Case "PREFERREDSOURCE"
                Return "Serial port"
            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()

        ' Reloads the configuration on each equipment change, starting from a fresh default
        ' OpenScapeConfiguration.
        _cdrFormat = ReadCdrFormat(Of OpenScapeConfiguration)(New OpenScapeConfiguration)
    End Sub

    Private Enum ExchangeCallInfo
        IncomingCall = 1
        OutgoingCall = 2
    End Enum

    ''' <summary>
    ''' Blank rows and rows with 11 or fewer fields are dropped without a message. Fields 0 and 1,
    ''' joined by a space, are parsed in the current culture; if they make a date and time, the row
    ''' uses the V3 layout.
    ''' </summary>
    Protected Overrides Sub ParseRow(row As String)
        If Not row.IsNullOrWhitespace Then
            Dim fields() As String = row.CsvSplit(_cdrFormat.CSVDelimiter)
            If fields.Count > 11 Then
                Dim dt As DateTime
                If DateTime.TryParse(fields(0) & " " & fields(1), dt) Then
                    ParseV3Row(fields)
                Else
                    ParseV5_V9Row(fields)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only rows whose field 1 is "00000000" produce a call. Other rows are skipped. The body reads
    ''' indexes up to 126, so a processed row needs at least 127 fields.
    ''' </summary>
    Protected Sub ParseV5_V9Row(Fields() As String)
        If Fields(1) = "00000000" Then
            Dim cdr = DatabaseWriter.CreateCall
            ' Fields 39 and 40 carry the origination and termination IDs. Fields 125 and 126 are
            ' the ingress and egress endpoints that GetDirection tests for an IP shape.
            cdr.CallDirection = GetDirection(Fields(39), Fields(40), Fields(125), Fields(126))
            Select Case cdr.CallDirection
                Case CallDirection.Incoming
                    ' A trunk leg is written as "G" followed by the endpoint text. Field 10 is the
                    ' called party and field 11 the calling party.
                    cdr.Originator = "G" & Fields(125)
                    cdr.Terminator = Fields(10)
                    cdr.CLID = Fields(11)
                Case CallDirection.Outgoing
                    cdr.Originator = Fields(11)
                    cdr.Terminator = "G" & Fields(126)
                    cdr.Dialnumber = Fields(10)
                Case CallDirection.Internal
                    cdr.Originator = Fields(11)
                    cdr.Terminator = Fields(10)
                Case Else
                    ' When the direction is Unknown, both legs are recorded as "G" endpoints, and
                    ' both numbers are kept as CLID and Dialnumber.
                    cdr.Originator = "G" & Fields(125)
                    cdr.Terminator = "G" & Fields(126)
                    cdr.CLID = Fields(11)
                    cdr.Dialnumber = Fields(10)
            End Select
            Dim dur As Integer
            Integer.TryParse(Fields(3), dur)
            ' Field 3 counts tenths of a second, so 125 gives 12.5. An unparseable value gives 0,
            ' and the record then becomes Transfer.
            cdr.CallDurationSeconds = dur / 10

            ' A zero duration marks the record as Transfer. Otherwise RecordType keeps the value
            ' CreateCall gave it.
            If cdr.CallDurationSeconds = 0 Then
                cdr.RecordType = RecordTypeEnum.Transfer
            End If

            Dim TerminateCode As Integer
            ' A non-numeric terminate code becomes 0 before it is cast to EnumTerminateReason.
            Integer.TryParse(Fields(18), TerminateCode)
            cdr.TerminateReason = CType(TerminateCode, EnumTerminateReason)
            cdr.AuthCode = Fields(98)

            ' Ring time runs from the start in field 2 to field 47, or to field 48 when field 47
            ' is blank. For example, a start at 10:00:00.0 and field 47 at 10:00:07.5 gives 7.5
            ' seconds. If both fields are blank, the ring time is Nothing.
            If String.IsNullOrWhiteSpace(Fields(47)) And Not String.IsNullOrWhiteSpace(Fields(48)) Then
                cdr.RingTimeSeconds = (GetDateTime(Fields(48)) - GetDateTime(Fields(2))).TotalSeconds
            ElseIf Not String.IsNullOrWhiteSpace(Fields(47)) Then
                cdr.RingTimeSeconds = (GetDateTime(Fields(47)) - GetDateTime(Fields(2))).TotalSeconds
            Else
                cdr.RingTimeSeconds = Nothing
            End If
            cdr.CallDateTime = GetDateTime(Fields(2))

            DatabaseWriter.SaveAsync(cdr)
        End If
    End Sub

    Protected Sub ParseV3Row(Fields() As String)
        ' ========================================
        ' Some standard variables
        Dim Cd0 As CallItem = DatabaseWriter.CreateCall

        ' Fields 0 and 1 hold the end of the call. The start is found later by subtracting the
        ' duration.
        Cd0.CallDateTime = CDate(Fields(0) & " " & Fields(1))

        ' CInt throws on a non-numeric field 8 or field 2, and the exception leaves this method
        ' without saving anything.
        Dim SYSTEM_ORIG_INFO As Integer = CInt(Fields(8))
        Dim DialedNumber As String = Fields(3)
        Dim CLID As String = Fields(6)
        Dim TrunkGr As Integer = CInt(Fields(2))
        Dim TmpDt As Date

        ' Field 5 is converted implicitly to a Date, and only its hours, minutes and seconds
        ' count. "00:02:15" gives 135 seconds.
        TmpDt = Fields(5)
        Cd0.CallDurationSeconds = New TimeSpan(TmpDt.Hour, TmpDt.Minute, TmpDt.Second).TotalSeconds
        If Cd0.CallDurationSeconds = 0 Then
            Cd0.RecordType = RecordTypeEnum.Transfer
            Cd0.TerminateReason = EnumTerminateReason.NormalCallClearing
        End If
        ' Moves the end time back to the start. An end of 14:05:00 with 135 seconds gives
        ' 14:02:45.
        Cd0.CallDateTime = Cd0.CallDateTime.AddSeconds(-Cd0.CallDurationSeconds)
        ' Ring time is set only when field 4 has text. It is read the same way as the duration.
        If Fields(4).Length > 0 Then
            TmpDt = Fields(4)
            Cd0.RingTimeSeconds = New TimeSpan(TmpDt.Hour, TmpDt.Minute, TmpDt.Second).TotalSeconds
        End If
        Cd0.AuthCode = Fields(9)

        ' ===============================
        ' Actual processing
        If SYSTEM_ORIG_INFO = 1 Then
            ' An origin value of 1 means incoming: the trunk group is the originator and field 3
            ' is the called extension. Any other value reverses the roles of fields 3 and 6.
            Cd0.Originator = ParserCommon.FormatTrunkLeg(TrunkGr)
            Cd0.Terminator = DialedNumber
            Cd0.CLID = CLID
            Cd0.Dialnumber = String.Empty
            Cd0.CallDirection = CallDirection.Incoming
        Else
            Cd0.Originator = DialedNumber
            Cd0.Terminator = ParserCommon.FormatTrunkLeg(TrunkGr)
            Cd0.CLID = String.Empty
            Cd0.Dialnumber = CLID
            Cd0.CallDirection = CallDirection.Outgoing
        End If

        DatabaseWriter.Save(Cd0)
    End Sub

    ''' <summary>
    ''' Only the pairs 901/903, 900/903, 900/902 and 901/902 are classified. Every other pair, and
    ''' any unmatched endpoint case, yields Unknown.
    ''' </summary>
    Private Function GetDirection(OriginationID As String, TerminationID As String, IngressEndPoint As String, EgressEndPoint As String) As CallDirection
        Dim ret As CallDirection

        ' For the 901/903 pair, an IP-shaped ingress and egress give Internal, an IP ingress alone
        ' gives Outgoing, an IP egress alone gives Incoming, and neither gives Unknown.
        If OriginationID = "901" And TerminationID = "903" Then
            If IsIPAddress(IngressEndPoint) Then
                If IsIPAddress(EgressEndPoint) Then
                    ret = CallDirection.Internal
                Else
                    ret = CallDirection.Outgoing
                End If
            Else
                If IsIPAddress(EgressEndPoint) Then
                    ret = CallDirection.Incoming
                Else
                    ret = CallDirection.Unknown
                End If
            End If
        ElseIf OriginationID = "900" And TerminationID = "903" Then
            ' For the 900/903 pair, only the egress endpoint decides the direction.
            If IsIPAddress(EgressEndPoint) Then
                ret = CallDirection.Internal
            Else
                ret = CallDirection.Outgoing
            End If
        ElseIf OriginationID = "900" And TerminationID = "902" Then
            ret = CallDirection.Internal
        ElseIf OriginationID = "901" And TerminationID = "902" Then
            ' For the 901/902 pair, the direction is Internal only when the egress is IP-shaped.
            If IsIPAddress(EgressEndPoint) Then
                ret = CallDirection.Internal
            Else
                ret = CallDirection.Unknown
            End If
        Else
            ret = CallDirection.Unknown
        End If
        Return ret
    End Function

    Private Function IsIPAddress(EndPointAddress As String) As Boolean
        Dim ret As Boolean = False
        Dim pos As Int16 = 0
        pos = InStr(EndPointAddress, ".")
        If pos > 0 Then
            Try
                ret = Integer.Parse(Mid(EndPointAddress, 1, pos - 1)) <> 0
            Catch
                ret = False
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Drops the last five characters and parses the rest exactly with the invariant culture. When
    ''' RespectTimeZone is set, it then adds the local offset captured in the constructor. Any
    ''' failure, including text shorter than five characters, returns the fixed 1900 fallback
    ''' instead of throwing.
    ''' </summary>
    Private Function GetDateTime(DT As String) As DateTime
        Try
            Dim ret As DateTime = DateTime.ParseExact(DT.Substring(0, DT.Length - 5), DT_FORMAT_TZ, System.Globalization.CultureInfo.InvariantCulture)
            If _cdrFormat.RespectTimeZone Then
                ret = ret.Add(Offset)
            End If
            Return ret
        Catch
            Return New DateTime(1900, 1, 1, 0, 0, 0)
        End Try
    End Function
End Class
