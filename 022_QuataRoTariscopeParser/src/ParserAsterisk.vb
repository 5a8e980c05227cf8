' Turns call detail records from a text stream into saved call items. ParseRow dispatches each
' line to one of three paths: comma-separated rows read by column name, AMI CdrEvent lines and AMI
' TransferEvent lines. Both record paths fill the shared ThisCall through the same steps: record
' type from disposition, direction from the numbering plan, call legs, times and durations. They
' then hand the call to DatabaseWriter. OnEquipmentChanged must run before any row is parsed,
' because it creates _transfers and _cdrFormat and sets the default column map. Transfer events
' are kept in _transfers so that the two CDR events of a transfer can be paired when they arrive.
Imports System.Globalization
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.DatabaseModel

Public Class ParserAsterisk : Inherits ParserTextStream

    Private Const PBX_NAME As String = "Asterisk"
    ''' <summary>
    ''' Loaded in OnEquipmentChanged; supplies InvertSrcDest for the column map and
    ''' AccountCodeFieldName for the authorization code.
    ''' </summary>
    Private _cdrFormat As AsteriskConfiguration
    ''' <summary>
    ''' Holds one TransferItem under both its UniqueId and its TargetUniqueId, so whichever CDR
    ''' event arrives first finds the same item; recreated empty on each equipment change.
    ''' </summary>
    Dim _transfers As Dictionary(Of String, TransferItem)
    ''' <summary>
    ''' Compared with the whole dst column; a dst of exactly "s" is replaced by "0000" in
    ''' ParseRecord.
    ''' </summary>
    Private Const START_MARKER As Char = "s"c

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' Recording folder, fast import, recording playback and AMI commands are claimed here; every
    ''' other feature is decided by the base parser.
    ''' </summary>
    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.RecordingFolder, PbxParserFeature.FastImport, PbxParserFeature.ListenRecordings, PbxParserFeature.AmiCommands
                Return True
            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    ''' <summary>
    ''' The base runs first, then state is rebuilt in order: transfers cleared, format read with the
    ''' given defaults, numbering plan loaded, column map chosen. Default positions start at 1, so
    ''' column 0 is unmapped. InvertSrcDest swaps both src/dst and channel/dstchannel. A "#" header
    ''' row later replaces this map.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()

        _transfers = New Dictionary(Of String, TransferItem)
        _cdrFormat = ReadCdrFormat(Of AsteriskConfiguration)(New AsteriskConfiguration With {.AutoDirectionDetection = True, .UseClidAsOriginator = False, .NumberPlanDirectionDetection = True})
        ReadNumberingPlan()

        If _cdrFormat.InvertSrcDest Then
            FieldPositions = New Dictionary(Of String, Integer)(StringComparer.InvariantCultureIgnoreCase) From {
                {"dst", 1},
                {"src", 2},
                {"dcontext", 3},
                {"clid", 4},
                {"dstchannel", 5},
                {"channel", 6},
                {"lastapp", 7},
                {"lastdata", 8},
                {"start", 9},
                {"answer", 10},
                {"calldate", 11},
                {"duration", 12},
                {"billsec", 13},
                {"disposition", 14}
                }
        Else
            FieldPositions = New Dictionary(Of String, Integer)(StringComparer.InvariantCultureIgnoreCase) From {
                {"src", 1},
                {"dst", 2},
                {"dcontext", 3},
                {"clid", 4},
                {"channel", 5},
                {"dstchannel", 6},
                {"lastapp", 7},
                {"lastdata", 8},
                {"start", 9},
                {"answer", 10},
                {"calldate", 11},
                {"duration", 12},
                {"billsec", 13},
                {"disposition", 14}
                }
        End If
    End Sub

    ''' <summary>
    ''' parameters must hold at least one element; unmatched commands fall through to the base
    ''' implementation.
    ''' </summary>
    Public Overrides Function CustomCommand(parameters() As String) As Object
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Fonality Trixbox, Asterisk (MySQL, master.csv), Altitude"
            Case "PREFERREDSOURCE"
                Return "Asterisk AMI"
        End Select

        Return MyBase.CustomCommand(parameters)
    End Function

    ''' <summary>
    ''' AMI prefixes are tested before CSV splitting, since AMI lines also contain commas. A data
    ''' row is parsed only when it has more than 10 columns, calldate parses as a date, billsec is
    ''' numeric and disposition is not. Other rows are dropped without a log entry beyond the first
    ''' debug line.
    ''' </summary>
    Protected Overrides Sub ParseRow(row As String)
        Logger.Debug("ParseRow: " & row)
        If row.IsNullOrWhitespace() Then Return

        If row.StartsWith("CdrEvent {") Then
            ParseRecordAmi(row)
            Return
        End If

        If row.StartsWith("TransferEvent {") Then
            ParseRecordAmiTransfer(row)
            Return
        End If

        Dim lps As String() = CsvSplit(row, ","c)
        If lps(0).StartsWith("#") Then
            Logger.Debug("Headers parse: " & row)
            ParseHeader(lps)
            Return
        End If

        If lps.Count > 10 Then
            If IsCallDateTime(GetItem(lps, "calldate")) AndAlso GetItem(lps, "billsec").IsNumeric AndAlso Not GetItem(lps, "disposition").IsNumeric Then
                Logger.Debug("Regular row: {0}", row)
                ParseRecord(lps)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the text from the brace on, with a leading space added so GetItemAmi's " name:"
    ''' search can match; a trailing brace is dropped. The same item is stored under both ids, and a
    ''' repeated id overwrites the earlier entry.
    ''' </summary>
    Private Sub ParseRecordAmiTransfer(row As String)
        'Aug 11 17:08:08.660 DEBUG[6459][C-00000105]: res_ami.c: Fields: TransferEvent {Privilege: call,all;
        'TransferMethod: AMI; UniqueId: 1660223888.122; SIP-Callid: [e3K]174505402041255751@192.168.34.130; CallerChannel: SIP/2201-000000e2;
        'TransferTargetChannel: SIP/2101-000000e1; Transfer2Parking; ParkingLot: default; ParkingSpace: 701; TransferTargetCallerIDNum: ""; TransferTargetCallerIDName: ""}.
        '12:20:18.82 SIP/[ynf]I42223-00006e1f-|Event: TransferEvent; Privilege: call,all; TransferMethod: AMI; UniqueId: 1660224018.228905;
        'SIP-Callid: [yp6]1660224018703_387543/$pTCdt05tTTyfN9pkohwQ..$pT1Qd05c2IqqN2!!$pck1AVAAAAA.$qu2RqHRz@FSPL1370296-1; CallerChannel: PJSIP/FSPL1370296-00007a60;
        'TransferTargetChannel: PJSIP/FSPL121-00007a63; ConsultationStart; TransfereeConsultationStartEvent: no; TransferTargetCallerIDNum: ""; TransferTargetCallerIDName: ""}.
        row = " " + row.SubstringFrom("{")
        If row.EndsWith("}") Then row = row.Substring(0, row.Length - 1)

        ' " UniqueId:" cannot match inside "TargetUniqueId:", because GetItemAmi requires a space
        ' before the name. A missing TargetUniqueId gives an empty string, which then becomes a
        ' key.
        Dim targetId = GetItemAmi(row, AsteriskFields.Ami_TargetUniqueId)
        Dim uniqueId = GetItemAmi(row, AsteriskFields.Ami_UniqueId)
        Dim item As New TransferItem With {.UniqueId = uniqueId, .UniqueTargetId = targetId}
        _transfers.Item(targetId) = item
        _transfers.Item(uniqueId) = item
    End Sub

    Private Sub ParseRecordAmi(row As String)
        'Aug 11 17:08:08.775 DEBUG[6459][C-00000105]: res_ami.c: Fields: CdrEvent {Privilege: cdr,all; LDID: ""; UUID: "be8eb9f0-a713-42c7-9974-1f964c717b8a";
        '"debug": YES; Event: CDR; Cdr_Type: 1; AccountCode: "656_0"; Source: "2103"; Destination: "0800800023"; DestinationContext: "users"; CallerId: <2103>;
        'Channel: "SIP/2103-000000e1"; DestinationChannel: "SIP/TL-1-TK-02"; LastApplication: "Dial"; LastData: "SIP/TL-1-TK-02/0800800023"; StartTime: "2013-08-11 17:08:02";
        'AnswerTime: "2013-08-11 17:08:04"; EndTime: "2013-08-11 17:08:08"; Duration: "6"; BillableSeconds: "4"; Disposition: "ANSWERED"; AMAFlags: "Documentation"; DialStatus: "ANSWER";
        'PeerAccount: ""; UniqueId: "1660223888.122"; LinkedId: "1660223888.122"; UserField: ""; CDR(Proto): "SIP"; CDR(URI): "sip%3A2103%4010%2E121%2E111%2E48"; CDR(CallId):"122940846-08876e32%40192%2E168%2E34%2E114";
        'CDR(ConnectTime): "2013-08-11 17:08:04"; CDR(canreinvite): "yes"; CDR(Calling Url):"%3Csip%3A2103%4010%2E121%2E111%2E48%3E"};

        row = " " + row.SubstringFrom("{")
        If row.EndsWith("}") Then row = row.Substring(0, row.Length - 1)

        'Next, the call record is created
        ThisCall = DatabaseWriter.CreateCall()
        ' Runs first so that RecordType is already set before the transfer pairing below can
        ' override it with Transfer.
        DetectRecordType(ThisCall, GetItemAmi(row, AsteriskFields.Field_Disposition))

        Dim Src = GetItemAmi(row, AsteriskFields.Field_Src)
        Dim Clid As String = GetItemAmi(row, AsteriskFields.Ami_Clid)
        Dim UniqueId As String = GetItemAmi(row, AsteriskFields.Ami_UniqueId)

        ' An empty Source falls back to the number decoded from the CallerId value.
        If Src.IsNullOrWhitespace() Then
            Src = DecodedNumber.DecodePhoneNumberSIP(Clid).Number
        End If

        Dim Dst As String = GetItemAmi(row, AsteriskFields.Ami_Destination)
        ' A leading asterisk is removed before the plan lookup, so "*72" is checked as "72".
        If (Dst.IndexOf("*") = 0) Then
            Dst = Dst.Substring(1)
        End If
        ' Each flag means "outside the numbering plan", so any non-numeric number counts as
        ' external.
        ThisCall.DetectCallDirection(Not IsInDnPlan(Src), Not IsInDnPlan(Dst))

        Dim SrcChannel = GetItemAmi(row, AsteriskFields.Field_SrcChannel)
        Dim DstChannel As String = GetItemAmi(row, AsteriskFields.Ami_DestinationChannel)
        ' A transit call that has a destination number but no destination channel is reclassified
        ' as incoming.
        If Not Dst.IsNullOrEmpty() AndAlso DstChannel.IsNullOrEmpty() AndAlso ThisCall.CallDirection = CallDirection.Transit Then
            'For whatever reason some gateways are not putting the destination channel for incoming/outgoing calls
            ThisCall.CallDirection = CallDirection.Incoming
        End If

        DstChannel = DstChannel.SubstringFrom("FMPR-")

        UpdateCallLegs(ThisCall, Src, Dst, SrcChannel, DstChannel, Clid)
        ThisCall.AuthCode = GetItemAmi(row, _cdrFormat.AccountCodeFieldName)

        'Record type must be detected before DateTime and Durations
        ThisCall.CallDateTime = GetCallDateTime(GetItemAmi(row, AsteriskFields.Ami_StartTime))
        ' RawData holds the end time; the transfer pairing below subtracts the end times of the
        ' two calls.
        ThisCall.RawData = GetCallDateTime(GetItemAmi(row, AsteriskFields.Ami_EndTime))
        Dim Duration = GetItemAmi(row, AsteriskFields.Ami_Duration)
        Dim DurationBillable = GetItemAmi(row, AsteriskFields.Ami_DurationBillable)
        ' With BillableSeconds present, Duration 6 and BillableSeconds 4 give a call duration of 4
        ' and a ring time of 2. With only Duration present, all of it is ring time.
        If DurationBillable.IsNotEmpty() Then
            ThisCall.CallDurationSeconds = Integer.Parse(DurationBillable)
            ThisCall.RingTimeSeconds = Integer.Parse(Duration) - ThisCall.CallDurationSeconds
        ElseIf Duration.IsNotEmpty() Then
            ThisCall.RingTimeSeconds = Integer.Parse(Duration)
        End If

        ' When the transferring call (UniqueId side) arrives, it becomes LinkedCall. If its target
        ' is not known yet, it returns unsaved and waits for the target. A target arriving first
        ' is saved at the end of this method, and saved again once the pair completes.
        Dim transfer As TransferItem = Nothing
        If _transfers.TryGetValue(UniqueId, transfer) Then
            ThisCall.RecordType = RecordTypeEnum.Transfer
            If transfer.UniqueId = UniqueId Then
                transfer.LinkedCall = ThisCall
                If transfer.TargetCall Is Nothing Then Return
            End If

            If transfer.UniqueTargetId = UniqueId Then transfer.TargetCall = ThisCall
            ' Once both calls are known, the gap between their end times is added to the linked
            ' call. Ends at 10:00:00 and 10:00:30 add 30 seconds. The linked call is saved before
            ' its ID is copied into the target's ParentCallID.
            If (transfer.TargetCall IsNot Nothing AndAlso transfer.LinkedCall IsNot Nothing) Then
                Dim call1 = transfer.LinkedCall
                Dim call2 = transfer.TargetCall

                Dim dur = CDate(call2.RawData) - CDate(call1.RawData)
                call1.CallDurationSeconds += CInt(dur.TotalSeconds)

                DatabaseWriter.Save(call1, Nothing)

                call2.ParentCallID = call1.ID
                DatabaseWriter.Save(call2, Nothing)
                Return
            End If
        End If

        DatabaseWriter.Save(ThisCall, Nothing)
    End Sub

    ''' <summary>
    ''' The search is case-insensitive and looks for the name preceded by a space and followed by a
    ''' colon, so " Destination:" never matches "DestinationChannel:". The value starts just after
    ''' the colon and ends at the next semicolon. A match at index 0 counts as absent.
    ''' </summary>
    Public Function GetItemAmi(row As String, itemName As String) As String
        Dim loc As Integer = row.IndexOf(" " & itemName & ":", StringComparison.InvariantCultureIgnoreCase)
        If loc <= 0 Then Return String.Empty

        Return row.Substring(loc + itemName.Length + 2).SubstringUntil(";")
    End Function

    ''' <summary>
    ''' Removes the "#" and quotes from the first name and maps each header name to its 0-based
    ''' column. This map uses the default case-sensitive comparer, and a duplicated header name
    ''' makes Add throw.
    ''' </summary>
    Private Sub ParseHeader(Recwords() As String)
        Recwords(0) = Recwords(0).Substring(1).Replace("""", String.Empty)
        FieldPositions = New Dictionary(Of String, Integer)
        For i As Integer = 0 To Recwords.Count - 1
            FieldPositions.Add(Recwords(i), i)
        Next

        Logger.Debug("Headers processed: {0}", FieldPositions.Count)
    End Sub

    ''' <summary>
    ''' The call being built by the current row; both parse paths overwrite it.
    ''' </summary>
    Private ThisCall As CallItem
    ''' <summary>
    ''' Column name to index, used by GetItem; replaced wholesale by OnEquipmentChanged and
    ''' ParseHeader.
    ''' </summary>
    Private FieldPositions As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Same steps as the AMI path, except that the "s" destination is mapped to "0000" and there is
    ''' no transfer pairing. duration must parse as an integer or Integer.Parse throws; ParseRow
    ''' only checked billsec.
    ''' </summary>
    Private Sub ParseRecord(Recwords() As String)
        'Next, the call record is created
        ThisCall = DatabaseWriter.CreateCall()
        DetectRecordType(ThisCall, GetItem(Recwords, AsteriskFields.Field_Disposition))

        Dim Src = GetItem(Recwords, AsteriskFields.Field_Src)
        Dim Clid As String = GetItem(Recwords, AsteriskFields.Field_Clid)
        If Src.IsNullOrWhitespace() Then
            Src = DecodedNumber.DecodePhoneNumberSIP(Clid).Number
        End If

        Dim Dst As String = GetItem(Recwords, AsteriskFields.Field_Dst)
        If Dst = START_MARKER Then
            'Fonality
            Dst = "0000"
        End If
        ThisCall.DetectCallDirection(Not IsInDnPlan(Src), Not IsInDnPlan(Dst))
        Dim SrcChannel = GetItem(Recwords, AsteriskFields.Field_SrcChannel)
        Dim DstChannel As String = GetItem(Recwords, AsteriskFields.Field_DstChannel)
        If Not Dst.IsNullOrEmpty() AndAlso DstChannel.IsNullOrEmpty() AndAlso ThisCall.CallDirection = CallDirection.Transit Then
            'For whatever reason some gateways are not putting the destination channel for incoming/outgoing calls
            ThisCall.CallDirection = CallDirection.Incoming
        End If

        DstChannel = DstChannel.SubstringFrom("FMPR-")
        UpdateCallLegs(ThisCall, Src, Dst, SrcChannel, DstChannel, Clid)
        ThisCall.AuthCode = GetItem(Recwords, _cdrFormat.AccountCodeFieldName)

        ThisCall.CallDateTime = GetCallDateTime(GetItem(Recwords, AsteriskFields.Field_CallDate))
        ThisCall.CallDurationSeconds = Integer.Parse(GetItem(Recwords, AsteriskFields.Field_CallDuration))
        ThisCall.RingTimeSeconds = Integer.Parse(GetItem(Recwords, AsteriskFields.Field_FullDuration)) - ThisCall.CallDurationSeconds

        DatabaseWriter.Save(ThisCall, Nothing)
    End Sub

    ''' <summary>
    ''' Matching is exact and case-sensitive. Only ANSWERED leaves RecordType untouched; every other
    ''' value, known or not, marks the call not answered.
    ''' </summary>
    Private Shared Sub DetectRecordType(ThisCall As CallItem, Disposition As String)
        Select Case Disposition
            Case AsteriskFields.STR_ANSWERED
                ThisCall.TerminateReason = EnumTerminateReason.NormalCallClearing
            Case AsteriskFields.STR_NOANSWER
                ThisCall.RecordType = RecordTypeEnum.NotAnswered
                ThisCall.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted
            Case AsteriskFields.STR_BUSY
                ThisCall.RecordType = RecordTypeEnum.NotAnswered
                ThisCall.TerminateReason = EnumTerminateReason.UserBusy
            Case AsteriskFields.STR_FAILED
                ThisCall.RecordType = RecordTypeEnum.NotAnswered
                ThisCall.TerminateReason = EnumTerminateReason.Unknown
            Case Else
                Logger.Debug("Unknown disposition type: {0}", Disposition)
                ThisCall.RecordType = RecordTypeEnum.NotAnswered
                ThisCall.TerminateReason = EnumTerminateReason.Unknown
        End Select
    End Sub

    Private Shared Sub UpdateCallLegs(ThisCall As CallItem, Src As String, Dst As String, SrcChannel As String, DstChannel As String, Clid As String)
        Dim dc As String = DstChannel
        If DstChannel.IsNullOrEmpty() Then
            DstChannel = "0.0.0.0"
        End If

        Select Case ThisCall.CallDirection
            Case CallDirection.Internal
                ThisCall.Originator = Src
                ThisCall.OriginatorAux = SrcChannel
                ThisCall.Terminator = Dst
                ThisCall.TerminatorAux = dc
                ThisCall.Dialnumber = String.Empty
                ThisCall.CLID = String.Empty
            Case CallDirection.Incoming
                ' An incoming call with no caller id uses the source number as CLID.
                If Clid.IsNullOrEmpty() AndAlso Not Src.IsNullOrEmpty() Then
                    Clid = Src
                End If
                ThisCall.Originator = ParserCommon.FormatGateway(SrcChannel.SubstringUntil("-"))
                ThisCall.OriginatorAux = SrcChannel
                ThisCall.Terminator = Dst
                ThisCall.TerminatorAux = dc
                ThisCall.CLID = Clid.SubstringFrom("<").SubstringUntil(">")
            Case CallDirection.Outgoing
                ThisCall.Originator = Src
                ThisCall.OriginatorAux = SrcChannel
                ThisCall.Terminator = ParserCommon.FormatGateway(DstChannel.SubstringUntil("-"))
                ThisCall.TerminatorAux = dc
                ThisCall.Dialnumber = Dst
                ThisCall.CLID = String.Empty
            Case CallDirection.Transit
                ThisCall.Originator = ParserCommon.FormatGateway(SrcChannel.SubstringUntil("-"))
                ThisCall.OriginatorAux = SrcChannel
                ThisCall.Terminator = ParserCommon.FormatGateway(DstChannel.SubstringUntil("-"))
                ThisCall.TerminatorAux = dc
                ThisCall.Dialnumber = Dst
                ThisCall.CLID = Clid.SubstringFrom("<").SubstringUntil(">")
            Case Else
                'Do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Returns an empty string when the name is not in the map or the row has fewer columns than
    ''' the mapped position.
    ''' </summary>
    Private Function GetItem(Fields() As String, Fieldname As String) As String
        Dim pos As Integer
        If FieldPositions.TryGetValue(Fieldname, pos) _
            AndAlso pos < Fields.Count() Then

            Return Fields(pos)
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' The number must parse as a Long, so empty or channel-like text returns False. Plan ranges
    ''' include both FromDN and ToDN.
    ''' </summary>
    Private Function IsInDnPlan(Number As String) As Boolean
        Dim res As Long
        If Not Long.TryParse(Number, res) Then Return False

        Return EquipmentNumberingPlan.Any(Function(itm) res >= itm.FromDN AndAlso res <= itm.ToDN)
    End Function

    ''' <summary>
    ''' Tries the invariant culture first, then the current culture; if both fail, the second
    ''' parse's exception reaches the caller.
    ''' </summary>
    Private Shared Function GetCallDateTime(val As String) As DateTime
        Try
            Return DateTime.Parse(val, CultureInfo.InvariantCulture)
        Catch
            Return DateTime.Parse(val)
        End Try
    End Function

    ''' <summary>
    ''' Same two-culture order as GetCallDateTime, but without throwing; ParseRow uses it to
    ''' recognize data rows.
    ''' </summary>
    Private Shared Function IsCallDateTime(val As String) As Boolean
        Dim d As DateTime
        Dim res As Boolean = False
        res = DateTime.TryParse(val, CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d)
        If Not res Then res = DateTime.TryParse(val, d)

        Return res
    End Function

    ''' <summary>
    ''' Pairs the CDRs of one transfer: the transferring call, matched by UniqueId, and the target
    ''' call, matched by UniqueTargetId; each call slot stays Nothing until that CDR arrives.
    ''' </summary>
    Friend Class TransferItem
        Public UniqueId As String
        Public UniqueTargetId As String
        Public LinkedCall As CallItem
        Public TargetCall As CallItem
    End Class

End Class

''' <summary>
''' Field names for both formats: lowercase CSV column names that must match the FieldPositions
''' keys, AMI key names searched by GetItemAmi, and the exact disposition strings compared in
''' DetectRecordType.
''' </summary>
Friend Class AsteriskFields

    Public Const Field_CallDate As String = "calldate"
    Public Const Field_CallDuration As String = "billsec"
    Public Const Field_FullDuration As String = "duration"
    Public Const Field_Clid As String = "clid"
    Public Const Field_SrcChannel As String = "channel"
    Public Const Field_DstChannel As String = "dstchannel"
    Public Const Field_Src As String = "src"
    Public Const Field_Dst As String = "dst"
    Public Const Field_Disposition As String = "disposition"

    Public Const Ami_Clid As String = "CallerId"
    Public Const Ami_UniqueId As String = "UniqueId"
    Public Const Ami_TargetUniqueId As String = "TargetUniqueId"
    Public Const Ami_Destination As String = "Destination"
    Public Const Ami_DestinationChannel As String = "DestinationChannel"
    Public Const Ami_StartTime As String = "StartTime"
    Public Const Ami_EndTime As String = "EndTime"
    Public Const Ami_Duration As String = "Duration"
    Public Const Ami_DurationBillable As String = "BillableSeconds"
    Public Const Ami_CdrPrefix As String = "CdrEvent {"
    Public Const Ami_TransferPrefix As String = "TransferEvent {"

    Public Const STR_ANSWERED As String = "ANSWERED"
    Public Const STR_NOANSWER As String = "NO ANSWER"
    Public Const STR_BUSY As String = "BUSY"
    Public Const STR_FAILED As String = "FAILED"

End Class
