' Collects the CDR legs of one Cisco IOS call, decides when the set is complete, and turns it into
' call records written to the database. A caller adds legs with AddLeg, which also stores
' conference IDs so IsInThisCall can match later legs to this call. IsFinished then tests whether
' every leg has its partner. Process consumes the Legs list itself: it sorts it, pairs TWC legs of
' opposite direction into records, moves related transfer, forward, hold and resume legs into each
' record, and writes each record, linking later records to the last paired one. All leg lookups go
' through the GetLegForType overloads, where each filter is switched off by its default value.
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Parser.CiscoIos
Friend Class CiscoIosCallData
    ''' <summary>
    ''' Gateway name used for an external side when no trunk label, interface description or remote
    ''' media IP is available.
    ''' </summary>
    Private Const GW_UNKNOWN As String = "unknown"
    ''' <summary>
    ''' Legs stay in arrival order until Process sorts this same list in place and removes the legs
    ''' it consumes.
    ''' </summary>
    Public ReadOnly Legs As List(Of CiscoIosCallLeg)
    ''' <summary>
    ''' Lower-cased conference identifiers from AddLeg, two per leg (the leg's own ConfID plus
    ''' FeatureField7 for TWC legs or FeatureField5 otherwise), so duplicates are expected.
    ''' </summary>
    Public ReadOnly ConfIDs As List(Of String)
    Private ReadOnly _cdrFormat As CiscoIOSConfiguration
    Private ReadOnly _pbxId As Integer

    ''' <summary>
    ''' The configuration and pbxId are passed to each CiscoIosRecord built in Process, and
    ''' UseCollectedCdn is read from the configuration directly.
    ''' </summary>
    Public Sub New(ByVal CDRFormat As CiscoIOSConfiguration, ByVal pbxId As Integer)
        MyBase.New()
        _cdrFormat = CDRFormat
        Legs = New List(Of CiscoIosCallLeg)
        ConfIDs = New List(Of String)
        _pbxId = pbxId
    End Sub
    ''' <summary>
    ''' With no legs added, FirstOrDefault yields Nothing and the text ends after "ConfID: ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("ConfID: {0}", ConfIDs.FirstOrDefault)
    End Function
    ''' <summary>
    ''' A leg belongs here when its ConfID is already in ConfIDs, or when its linked feature field
    ''' is (FeatureField7 for TWC, FeatureField5 otherwise, lower-cased), or when any held leg has
    ''' the same CallID. For a new call with no legs this returns False.
    ''' </summary>
    Friend Function IsInThisCall(ByVal Leg As CiscoIosCallLeg) As Boolean
        Dim CallID As Integer = Leg.GetCallID
        If Me.ConfIDs.Contains(Leg.GetConfID) Then Return True
        Select Case Leg.GetLegType
            Case LegTypeEnum.TWC
                If Me.ConfIDs.Contains(Leg.GetW(CallLegField.FeatureField7).ToLower) Then Return True
            Case Else
                If Me.ConfIDs.Contains(Leg.GetW(CallLegField.FeatureField5).ToLower) Then Return True
        End Select
        Return Me.Legs.Any(Function(CurrentLeg As CiscoIosCallLeg) CurrentLeg.GetCallID = CallID)
    End Function
    ''' <summary>
    ''' Returns True only when the legs form a complete call. Fewer than two legs is never finished,
    ''' and with exactly two legs the first leg alone decides, because any leg that does not return
    ''' earlier hits the three-leg check at once.
    ''' </summary>
    Public Function IsFinished() As Boolean
        Dim OriginateTWCLeg As CiscoIosCallLeg = Nothing
        If Me.Legs.Count < 2 Then Return False
        For Each ThisLeg As CiscoIosCallLeg In Me.Legs
            Select Case ThisLeg.GetLegType
                Case LegTypeEnum.TWC
                    ' In the two-leg case the pair is complete when another TWC leg with the
                    ' opposite direction and the same ConfID exists, and the LegAnswer and
                    ' LegOriginate TWC legs disconnected at most 3 seconds apart. For example, a
                    ' gap of 2 seconds gives True and a gap of 4 seconds gives False.
                    If Me.Legs.Count = 2 Then
                        'twc with 2 legs
                        If Me.GetLegForType(Me.Legs, LegTypeEnum.TWC, ThisLeg.GetDirection, True, -1, ThisLeg.GetConfID, String.Empty, ThisLeg) IsNot Nothing Then
                            OriginateTWCLeg = Me.GetLegForType(Me.Legs, LegTypeEnum.TWC, LegDirectionEnum.LegAnswer)
                            If OriginateTWCLeg Is Nothing Then Return False
                            Dim AnswerLeg As CiscoIosCallLeg = Me.GetLegForType(Me.Legs, LegTypeEnum.TWC, LegDirectionEnum.LegOriginate)
                            If AnswerLeg Is Nothing Then Return False
                            Return If(Math.Abs((OriginateTWCLeg.GetDisconnectTime - AnswerLeg.GetDisconnectTime).TotalSeconds) <= 3, True, False)
                        End If
                    End If
            End Select
            ' From here, every leg of a call with three or more legs must have its partner; the
            ' first missing partner makes the call unfinished.
            If Me.Legs.Count < 3 Then Return False
            Select Case ThisLeg.GetLegType
                ' Feature legs must sit beside a TWC leg with the same direction, CallID and
                ' ConfID; the leg itself is excluded from the search through IgnoreLeg.
                Case LegTypeEnum.BXFER, LegTypeEnum.CFA, LegTypeEnum.CFBY, LegTypeEnum.CFNA, LegTypeEnum.CXFER, LegTypeEnum.HOLD
                    If Me.GetLegForType(Me.Legs, LegTypeEnum.TWC, ThisLeg.GetDirection, False, ThisLeg.GetCallID, ThisLeg.GetConfID, String.Empty, ThisLeg) Is Nothing Then Return False
            End Select
            ' Partner rules per type: BXFER needs a BXFER of opposite direction on the same
            ' ConfID, and HOLD needs an opposite-direction HOLD with the same FeatureField4.
            ' Forward legs need another leg of the same type with the same FeatureField4, in any
            ' direction. CXFER passes with either a HOLD on the same direction, CallID and ConfID,
            ' or an opposite-direction CXFER sharing ConfID and FeatureField4.
            Select Case ThisLeg.GetLegType
                Case LegTypeEnum.BXFER
                    If Me.GetLegForType(Me.Legs, LegTypeEnum.BXFER, ThisLeg.GetDirection, True, -1, ThisLeg.GetConfID, String.Empty, ThisLeg) Is Nothing Then Return False
                Case LegTypeEnum.HOLD
                    If Me.GetLegForType(Me.Legs, LegTypeEnum.HOLD, ThisLeg.GetDirection, True, -1, String.Empty, ThisLeg.GetW(CallLegField.FeatureField4), ThisLeg) Is Nothing Then Return False
                Case LegTypeEnum.CFNA, LegTypeEnum.CFBY, LegTypeEnum.CFA
                    If Me.GetLegForType(Me.Legs, ThisLeg.GetLegType, LegDirectionEnum.LegUnknown, False, -1, String.Empty, ThisLeg.GetW(CallLegField.FeatureField4), ThisLeg) Is Nothing Then Return False
                Case LegTypeEnum.CXFER
                    If Me.GetLegForType(Me.Legs, LegTypeEnum.HOLD, ThisLeg.GetDirection, False, ThisLeg.GetCallID, ThisLeg.GetConfID, String.Empty, ThisLeg) Is Nothing AndAlso Me.GetLegForType(Me.Legs, LegTypeEnum.CXFER, ThisLeg.GetDirection, True, -1, ThisLeg.GetConfID, ThisLeg.GetW(CallLegField.FeatureField4), ThisLeg) Is Nothing Then Return False
            End Select
        Next ThisLeg
        ' After every leg passes, the call is finished only if the first TWC LegAnswer leg has
        ' some TWC LegOriginate leg whose disconnect time is within 2 seconds of it. The tolerance
        ' here is 2 seconds, not the 3 used for two-leg calls.
        OriginateTWCLeg = Me.GetLegForType(Me.Legs, LegTypeEnum.TWC, LegDirectionEnum.LegAnswer)
        If OriginateTWCLeg IsNot Nothing Then Return Me.Legs.Any(Function(Leg As CiscoIosCallLeg) Leg.GetLegType = LegTypeEnum.TWC AndAlso Leg.GetDirection = LegDirectionEnum.LegOriginate AndAlso Math.Abs((Leg.GetDisconnectTime - OriginateTWCLeg.GetDisconnectTime).TotalSeconds) <= 2)
        Return False
    End Function
    ''' <summary>
    ''' Requires at least one leg and one conference ID, since AllLegs(0) and ConfIDs.First throw on
    ''' empty lists. AllLegs is the Legs list itself, so every Remove below also shrinks this
    ''' object's Legs.
    ''' </summary>
    Public Sub Process(ByVal DatabaseWriter As ICallsController, ByVal cmdSaveExtended As SqlCommand, ByVal ActiveDnPlanes As List(Of DNRange), ByVal ignoreZone As Boolean)
        Dim AllLegs As List(Of CiscoIosCallLeg) = Me.GetSortedLegsByFeatureID
        Dim FirstLeg As CiscoIosCallLeg = AllLegs(0)
        Global.Logger.Debug(Function() String.Format("Finished call:{0}, records in call: {1}{2}Total Confids: {3}", Me.ConfIDs.First, AllLegs.Count, vbCrLf, Me.ConfIDs.Count))
        Dim ThisCall As CiscoIosRecord = Nothing
        ' Holds the ID of the last written paired record. It stays 0 until one is written, and
        ' records built after that take it as ParentCallID.
        Dim ParentCallID As Long
        Dim TWCLeg As CiscoIosCallLeg = Nothing

        ' Each pass takes the first remaining TWC leg in feature-ID order, in any direction, and
        ' removes it, so the loop ends once no TWC leg is left.
        While Me.GetLegForType(TWCLeg, AllLegs, LegTypeEnum.TWC, LegDirectionEnum.LegUnknown)
            AllLegs.Remove(TWCLeg)
            If TWCLeg.GetLegType = LegTypeEnum.TWC Then
                Dim OtherLeg As CiscoIosCallLeg = Nothing
                ' The partner is a TWC leg of the opposite direction with the same ConfID. When
                ' one is found both legs form one record; otherwise the Else branch writes the
                ' single leg alone.
                If Me.GetLegForType(OtherLeg, AllLegs, LegTypeEnum.TWC, TWCLeg.GetDirection, True, -1, TWCLeg.GetConfID) Then
                    AllLegs.Remove(OtherLeg)
                    Dim ThisPhoneCall As New CiscoIosRecord(_cdrFormat, _pbxId)
                    ThisPhoneCall.Legs.Add(TWCLeg)
                    ThisPhoneCall.Legs.Add(OtherLeg)

                    ' The start time comes from SetupTime, converted with time-zone adjustment
                    ' unless ignoreZone is set.
                    ThisPhoneCall.CallItem.CallDateTime = CiscoIosGeneric.ConvertDateTime(TWCLeg.GetW(CallLegField.SetupTime), Not ignoreZone)
                    ThisPhoneCall.CallItem.CallDurationSeconds = TWCLeg.GetSessionDuration
                    ThisPhoneCall.CallItem.RingTimeSeconds = TWCLeg.RingTime
                    Dim OriginatorDialedNumber As String = String.Empty
                    Dim TerminatorDialedNumber As String = String.Empty
                    Try
                        ' The translated calling number is the last comma-separated item with its
                        ' first two characters dropped, so "x,ab123" gives "123". Any failure,
                        ' such as a last item shorter than two characters, leaves the number
                        ' empty.
                        OriginatorDialedNumber = If(TWCLeg.GetW(CallLegField.gw_final_xlated_cgn) = String.Empty, String.Empty, TWCLeg.GetW(CallLegField.gw_final_xlated_cgn).Split(CChar(","))(TWCLeg.GetW(CallLegField.gw_final_xlated_cgn).Split(CChar(",")).Length - 1).Substring(2))
                    Catch ex As Exception
                    End Try
                    Try
                        TerminatorDialedNumber = If(OtherLeg.GetW(CallLegField.gw_final_xlated_cgn) = String.Empty, String.Empty, OtherLeg.GetW(CallLegField.gw_final_xlated_cgn).Split(CChar(","))(OtherLeg.GetW(CallLegField.gw_final_xlated_cgn).Split(CChar(",")).Length - 1).Substring(2))
                    Catch ex As Exception
                    End Try
                    ' The leg's own CLID is preferred over the translated number. CLID then takes
                    ' the TWC side's number if it lies in the active DN ranges, and the partner's
                    ' number otherwise.
                    Dim origDialNum As String = ParserCommon.GetFirstNotEmpty(TWCLeg.CLID, OriginatorDialedNumber)
                    Dim termDialNum As String = ParserCommon.GetFirstNotEmpty(OtherLeg.CLID, TerminatorDialedNumber)
                    ThisPhoneCall.CallItem.CLID = If(ParserCiscoIOS.IsInDNPlane(origDialNum, ActiveDnPlanes), origDialNum, termDialNum)

                    ' Dialnumber follows the same rule, using each leg's terminator.
                    Dim origDialNumT As String = TWCLeg.GetTerminator
                    Dim TermDialNumT As String = OtherLeg.GetTerminator
                    ThisPhoneCall.CallItem.Dialnumber = If(ParserCiscoIOS.IsInDNPlane(origDialNumT, ActiveDnPlanes), origDialNumT, TermDialNumT)

                    ' With UseCollectedCdn, the collected called number (every "T" removed)
                    ' overrides the terminator; otherwise it is used only when no terminator was
                    ' chosen.
                    If _cdrFormat.UseCollectedCdn Then
                        ThisPhoneCall.CallItem.Dialnumber = ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.gw_collected_cdn).Replace("T", String.Empty), ThisPhoneCall.CallItem.Dialnumber)
                    Else
                        ThisPhoneCall.CallItem.Dialnumber = ParserCommon.GetFirstNotEmpty(ThisPhoneCall.CallItem.Dialnumber, TWCLeg.GetW(CallLegField.gw_collected_cdn).Replace("T", String.Empty))
                    End If

                    ThisPhoneCall.CallItem.DNIS = ParserCommon.GetFirstNotEmpty(TWCLeg.DNIS, OtherLeg.DNIS)
                    ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Regular
                    ThisPhoneCall.CallItem.TerminateReason = TWCLeg.GetCallTerminationReason

                    ThisPhoneCall.CallItem.AuthCode = TWCLeg.GetW(CallLegField.authCodeDescription)

                    ' A side counts as external when its number is outside the active DN ranges.
                    ' These flags drive the call direction and the gateway names below.
                    ThisPhoneCall.IsOriginatorExternal = Not ParserCiscoIOS.IsInDNPlane(ThisPhoneCall.CallItem.CLID, ActiveDnPlanes)
                    ThisPhoneCall.IsTerminatorExternal = Not ParserCiscoIOS.IsInDNPlane(ThisPhoneCall.CallItem.Dialnumber, ActiveDnPlanes)
                    ' A Dialnumber matching A##* (an A followed by at least two digits) gets a
                    ' leading C instead, so "A12" becomes "C12". The record then becomes a
                    ' Transfer to an internal terminator.
                    If ThisPhoneCall.CallItem.Dialnumber.IsLike("A##*") Then
                        ThisPhoneCall.CallItem.Dialnumber = "C" & ThisPhoneCall.CallItem.Dialnumber.Substring(1)
                        ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                        ThisPhoneCall.IsTerminatorExternal = False
                    End If
                    ThisPhoneCall.CallItem.CallDirection = ParserCommon.GetCallDirection(ThisPhoneCall.IsOriginatorExternal, ThisPhoneCall.IsTerminatorExternal)
                    ' External originators get a gateway name. For telephony legs it is the first
                    ' available of the TWC leg's inbound trunk group label, the partner's inbound
                    ' interface description, the TWC leg's remote media IP, then GW_UNKNOWN; other
                    ' protocols use only the remote media IP. Internal originators instead keep
                    ' FeatureField13, without its "dn:shared," prefix, in OriginatorAux.
                    If ThisPhoneCall.IsOriginatorExternal Then
                        Select Case TWCLeg.GetLegProtocolType
                            Case LegProtocolTypeEnum.ProtocolTelephony
                                ThisPhoneCall.CallItem.Originator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.In_trunkgroup_label), OtherLeg.GetW(CallLegField.In_intrfc_desc), TWCLeg.GetW(CallLegField.RemoteMediaGwIP), GW_UNKNOWN))
                            Case Else
                                ThisPhoneCall.CallItem.Originator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.RemoteMediaGwIP), GW_UNKNOWN))
                        End Select
                    Else
                        If TWCLeg.GetW(CallLegField.FeatureField13) <> String.Empty Then
                            ThisPhoneCall.CallItem.OriginatorAux = TWCLeg.GetW(CallLegField.FeatureField13).Replace("dn:shared,", "")
                        End If
                    End If

                    ' The terminator gateway comes from the partner leg's outbound fields, but the
                    ' protocol test still uses the TWC leg.
                    If ThisPhoneCall.IsTerminatorExternal Then
                        Select Case TWCLeg.GetLegProtocolType
                            Case LegProtocolTypeEnum.ProtocolTelephony
                                ThisPhoneCall.CallItem.Terminator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(OtherLeg.GetW(CallLegField.Out_trunkgroup_label), OtherLeg.GetW(CallLegField.Out_intrfc_desc), OtherLeg.GetW(CallLegField.RemoteMediaGwIP), GW_UNKNOWN))
                            Case Else
                                ThisPhoneCall.CallItem.Terminator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(OtherLeg.GetW(CallLegField.RemoteMediaGwIP), GW_UNKNOWN))
                        End Select
                    End If
                    ' Choosing the duration: differing session durations give the shorter one, so
                    ' 40 and 38 give 38, and equal zero durations give 0. Equal durations with
                    ' partner CodecRate "none" keep the partner's duration. Otherwise, if another
                    ' TWC leg is still waiting in AllLegs, the gap between the two connect times
                    ' is used; if not, the TWC leg's session duration set above stays.
                    If OtherLeg.GetSessionDuration <> TWCLeg.GetSessionDuration Then
                        ThisPhoneCall.CallItem.CallDurationSeconds = ParserCommon.MinValue(OtherLeg.GetSessionDuration, TWCLeg.GetSessionDuration)
                    ElseIf OtherLeg.GetSessionDuration + TWCLeg.GetSessionDuration = 0 Then
                        ThisPhoneCall.CallItem.CallDurationSeconds = 0
                    ElseIf String.Compare(OtherLeg.GetW(CallLegField.CodecRate), "none", StringComparison.OrdinalIgnoreCase) = 0 Then
                        ThisPhoneCall.CallItem.CallDurationSeconds = OtherLeg.GetSessionDuration
                    Else
                        Dim TWCOriginateLeg As CiscoIosCallLeg = GetLegForType(AllLegs, LegTypeEnum.TWC, LegDirectionEnum.LegUnknown)
                        If TWCOriginateLeg IsNot Nothing Then
                            ThisPhoneCall.CallItem.CallDurationSeconds = CInt((TWCOriginateLeg.GetConnectTime() - TWCLeg.GetConnectTime()).TotalSeconds)
                        End If
                    End If
                    ' Each AddRelatedLegs call moves every leg of that type on the given CallID
                    ' out of AllLegs into this record, so later passes cannot pick those legs up
                    ' again. Finding any such leg marks the record as a Transfer.
                    If AddRelatedLegs(AllLegs, LegTypeEnum.BXFER, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If AddRelatedLegs(AllLegs, LegTypeEnum.BXFER, OtherLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer

                    ' A second transfer record is built when a CXFER leg on the TWC leg's CallID
                    ' exists and exactly four CXFER legs remain in total, the last two sharing a
                    ' feature ID. Those four legs are removed from AllLegs and described by
                    ' ThisCall, which is written after this record.
                    If Me.GetLegForType(AllLegs, LegTypeEnum.CXFER, LegDirectionEnum.LegUnknown, False, TWCLeg.GetCallID) IsNot Nothing Then
                        Dim AllCXFERLegs As List(Of CiscoIosCallLeg) = Me.GetCXFERLegs(AllLegs)
                        If AllCXFERLegs.Count = 4 Then
                            If AllCXFERLegs(2).GetFeatureID = AllCXFERLegs(3).GetFeatureID Then
                                ThisCall = New CiscoIosRecord(_cdrFormat, _pbxId)
                                ThisCall.Legs.AddRange(AllCXFERLegs)
                                AllLegs.Remove(AllCXFERLegs(0))
                                AllLegs.Remove(AllCXFERLegs(1))
                                AllLegs.Remove(AllCXFERLegs(2))
                                AllLegs.Remove(AllCXFERLegs(3))
                                With ThisCall.CallItem
                                    .RecordType = RecordTypeEnum.Transfer
                                    ' The time comes from the fourth CXFER leg's ConnectTime. The
                                    ' duration is the absolute difference of the third and fourth
                                    ' legs' session durations, so 120 and 45 give 75.
                                    .CallDateTime = CiscoIosGeneric.ConvertDateTime(AllCXFERLegs(3).GetW(CallLegField.ConnectTime), Not ignoreZone)
                                    .CallDurationSeconds = Math.Abs(AllCXFERLegs(2).GetSessionDuration - AllCXFERLegs(3).GetSessionDuration)
                                    .CLID = AllCXFERLegs(0).CLID
                                    .DNIS = AllCXFERLegs(0).GetTerminator
                                    .TerminateReason = AllCXFERLegs(3).GetCallTerminationReason
                                    ' CLID and Dialnumber come from the fourth leg's forward IDs,
                                    ' swapped between transit calls and incoming or outgoing
                                    ' calls. For any other direction, Dialnumber stays unset and
                                    ' CLID stays as the first leg's.
                                    If ThisPhoneCall.CallItem.CallDirection = CallDirection.Transit Then
                                        .CLID = AllCXFERLegs(3).ForwardToID
                                        .Dialnumber = AllCXFERLegs(3).ForwardeeID
                                    ElseIf ThisPhoneCall.CallItem.CallDirection = CallDirection.Incoming OrElse ThisPhoneCall.CallItem.CallDirection = CallDirection.Outgoing Then
                                        .CLID = AllCXFERLegs(3).ForwardeeID
                                        .Dialnumber = AllCXFERLegs(3).ForwardToID
                                    End If
                                End With
                            End If
                        End If
                    End If
                    ' Remaining CXFER and CFNA legs on either CallID mark a Transfer; HOLD and
                    ' RESUME_CALL legs are attached without changing the record type.
                    If AddRelatedLegs(AllLegs, LegTypeEnum.CXFER, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If AddRelatedLegs(AllLegs, LegTypeEnum.CXFER, OtherLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If AddRelatedLegs(AllLegs, LegTypeEnum.CFNA, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If AddRelatedLegs(AllLegs, LegTypeEnum.CFNA, OtherLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    AddRelatedLegs(AllLegs, LegTypeEnum.HOLD, TWCLeg.GetCallID, ThisPhoneCall.Legs)
                    AddRelatedLegs(AllLegs, LegTypeEnum.HOLD, OtherLeg.GetCallID, ThisPhoneCall.Legs)
                    AddRelatedLegs(AllLegs, LegTypeEnum.RESUME_CALL, TWCLeg.GetCallID, ThisPhoneCall.Legs)
                    AddRelatedLegs(AllLegs, LegTypeEnum.RESUME_CALL, OtherLeg.GetCallID, ThisPhoneCall.Legs)

                    ' The first paired record has no parent; each later record points to the
                    ' previous paired record written in this loop.
                    If ParentCallID > 0 Then ThisPhoneCall.CallItem.ParentCallID = ParentCallID

#Region "Write TWC call"
                    ThisPhoneCall.WriteToDatabase(DatabaseWriter, cmdSaveExtended)
                    ' The ID is read after WriteToDatabase, so the CXFER record below and later
                    ' records link to this one.
                    ParentCallID = ThisPhoneCall.CallItem.ID
#End Region

                    If ThisCall IsNot Nothing Then
                        If ParentCallID > 0 Then ThisCall.CallItem.ParentCallID = ParentCallID
                        ThisCall.WriteToDatabase(DatabaseWriter, cmdSaveExtended)
                        ThisCall = Nothing
                    End If
                Else
                    ' A TWC leg with no partner becomes a record built from this leg alone.
                    Dim ThisPhoneCall As New CiscoIosRecord(_cdrFormat, _pbxId)
                    ThisPhoneCall.Legs.Add(TWCLeg)
                    With ThisPhoneCall.CallItem
                        .CallDateTime = CiscoIosGeneric.ConvertDateTime(TWCLeg.GetW(CallLegField.SetupTime), Not ignoreZone)
                        .CallDurationSeconds = TWCLeg.GetSessionDuration
                        ' Durations above 185000 seconds are only logged; the value is still
                        ' stored.
                        If .CallDurationSeconds > 185000 Then
                            Global.Logger.Debug("Suspicious call")
                        End If
                        .RingTimeSeconds = TWCLeg.RingTime
                        Dim XlatedClid As String = String.Empty
                        Try
                            XlatedClid = If(TWCLeg.GetW(CallLegField.gw_final_xlated_cgn) = String.Empty, String.Empty, TWCLeg.GetW(CallLegField.gw_final_xlated_cgn).Split(CChar(","))(TWCLeg.GetW(CallLegField.gw_final_xlated_cgn).Split(CChar(",")).Length - 1).Substring(2))
                        Catch ex As Exception
                        End Try
                        .CLID = ParserCommon.GetFirstNotEmpty(TWCLeg.CLID, XlatedClid)
                        .Dialnumber = TWCLeg.GetTerminator
                        .Dialnumber = ParserCommon.GetFirstNotEmpty(.Dialnumber, TWCLeg.GetW(CallLegField.gw_collected_cdn).Replace("T", String.Empty))
                        .RecordType = RecordTypeEnum.Regular
                        .TerminateReason = TWCLeg.GetCallTerminationReason
                        ThisPhoneCall.IsOriginatorExternal = Not ParserCiscoIOS.IsInDNPlane(.CLID, ActiveDnPlanes)
                        ThisPhoneCall.IsTerminatorExternal = Not ParserCiscoIOS.IsInDNPlane(.Dialnumber, ActiveDnPlanes)

                        ' A CLID or Dialnumber matching A#* (an A followed by a digit) loses the A
                        ' and is treated as internal, so "A5012" becomes "5012".
                        If .CLID.IsLike("A#*") Then
                            ThisPhoneCall.IsOriginatorExternal = False
                            .CLID = .CLID.Substring(1)
                        End If
                        If .Dialnumber.IsLike("A#*") Then
                            ThisPhoneCall.IsTerminatorExternal = False
                            .Dialnumber = .Dialnumber.Substring(1)
                        End If
                        .CallDirection = ParserCommon.GetCallDirection(ThisPhoneCall.IsOriginatorExternal, ThisPhoneCall.IsTerminatorExternal)
                        ' Gateway names come from the TWC leg only, since there is no partner leg.
                        If ThisPhoneCall.IsOriginatorExternal Then
                            Select Case TWCLeg.GetLegProtocolType
                                Case LegProtocolTypeEnum.ProtocolTelephony
                                    .Originator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.In_trunkgroup_label), GW_UNKNOWN))
                                Case Else
                                    .Originator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.RemoteMediaGwIP), GW_UNKNOWN))
                            End Select
                        ElseIf TWCLeg.GetW(CallLegField.FeatureField13).IsNotEmpty Then
                            .OriginatorAux = TWCLeg.GetW(CallLegField.FeatureField13).Replace("dn:shared,", "")
                        End If
                        If ThisPhoneCall.IsTerminatorExternal Then
                            Select Case TWCLeg.GetLegProtocolType
                                Case LegProtocolTypeEnum.ProtocolTelephony
                                    .Terminator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.Out_trunkgroup_label), TWCLeg.GetW(CallLegField.Out_intrfc_desc), GW_UNKNOWN))
                                Case Else
                                    .Terminator = ParserCommon.FormatGateway(ParserCommon.GetFirstNotEmpty(TWCLeg.GetW(CallLegField.RemoteMediaGwIP), GW_UNKNOWN))
                            End Select
                        End If
                        ' If another TWC leg is still in AllLegs, the duration becomes the gap
                        ' between its connect time and this leg's, so connect times 30 seconds
                        ' apart give 30.
                        Dim OriginateTWCLeg As CiscoIosCallLeg = GetLegForType(AllLegs, LegTypeEnum.TWC, LegDirectionEnum.LegUnknown)
                        If OriginateTWCLeg IsNot Nothing Then
                            .CallDurationSeconds = CInt((OriginateTWCLeg.GetConnectTime() - TWCLeg.GetConnectTime()).TotalSeconds)
                        End If
                    End With
                    ' BXFER and the three forward types mark a Transfer here. Unlike the paired
                    ' branch, CFBY and CFA legs are also attached, and only this leg's CallID is
                    ' searched.
                    If Me.AddRelatedLegs(AllLegs, LegTypeEnum.BXFER, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If Me.AddRelatedLegs(AllLegs, LegTypeEnum.CFNA, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If Me.AddRelatedLegs(AllLegs, LegTypeEnum.CFBY, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    If Me.AddRelatedLegs(AllLegs, LegTypeEnum.CFA, TWCLeg.GetCallID, ThisPhoneCall.Legs) Then ThisPhoneCall.CallItem.RecordType = RecordTypeEnum.Transfer
                    Me.AddRelatedLegs(AllLegs, LegTypeEnum.HOLD, TWCLeg.GetCallID, ThisPhoneCall.Legs)
                    Me.AddRelatedLegs(AllLegs, LegTypeEnum.RESUME_CALL, TWCLeg.GetCallID, ThisPhoneCall.Legs)
                    ' For busy, no-answer, rejected, failure and similar terminate reasons, the
                    ' duration is forced to 0, overriding any value set above.
                    If ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.UserBusy Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.NoUserResponding Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.SubscriberAbsent Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.CallRejected Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.DestinationOutOfOrder Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.NetworkOutOfOrder Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.TemporaryFailure Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.BearerCapabilityNotAuthorized Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.BearerCapabilityNotAvailable Or
                   ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.RequestedCallIdentityCleared Or
                    ThisPhoneCall.CallItem.TerminateReason = EnumTerminateReason.RecoveryOnTimerExpiry Then
                        ThisPhoneCall.CallItem.CallDurationSeconds = 0
                    End If
                    ' Unpaired records link to the last paired record written, but they do not
                    ' update ParentCallID themselves.
                    If ParentCallID > 0 Then ThisPhoneCall.CallItem.ParentCallID = ParentCallID
                    ThisPhoneCall.WriteToDatabase(DatabaseWriter, cmdSaveExtended)
                End If
            End If
        End While
    End Sub
    ''' <summary>
    ''' Registers two conference IDs per leg, so a later leg whose own ConfID or linked feature
    ''' field matches either entry is accepted by IsInThisCall.
    ''' </summary>
    Public Sub AddLeg(ByVal Leg As CiscoIosCallLeg)
        Me.Legs.Add(Leg)
        Me.ConfIDs.Add(Leg.GetConfID.ToLower)
        Select Case Leg.GetLegType
            Case LegTypeEnum.TWC
                Me.ConfIDs.Add(Leg.GetW(CallLegField.FeatureField7).ToLower)
            Case Else
                Me.ConfIDs.Add(Leg.GetW(CallLegField.FeatureField5).ToLower)
        End Select
    End Sub
    ''' <summary>
    ''' A negative CallID returns every CXFER leg, while a value of 0 or more filters by CallID. The
    ''' results keep the list order.
    ''' </summary>
    Private Function GetCXFERLegs(ByVal Legs As List(Of CiscoIosCallLeg), Optional ByVal CallID As Integer = -1) As List(Of CiscoIosCallLeg)
        Return (From ThisLeg As CiscoIosCallLeg In Legs Where ThisLeg.GetLegType = LegTypeEnum.CXFER AndAlso (CallID < 0 OrElse ThisLeg.GetCallID = CallID)).ToList
    End Function
    ''' <summary>
    ''' Runs the same search as the overload below, but returns the match through ReturnLeg so the
    ''' call can drive While and If tests.
    ''' </summary>
    Private Function GetLegForType(ByRef ReturnLeg As CiscoIosCallLeg, ByVal Legs As List(Of CiscoIosCallLeg), ByVal LegType As LegTypeEnum, Optional ByVal LegDirection As LegDirectionEnum = LegDirectionEnum.LegUnknown, Optional ByVal FindOppositeDirection As Boolean = False, Optional ByVal CallID As Integer = -1, Optional ByVal ConfID As String = "", Optional ByVal FeatureID As String = "", Optional ByVal IgnoreLeg As CiscoIosCallLeg = Nothing) As Boolean
        ReturnLeg = Me.GetLegForType(Legs, LegType, LegDirection, FindOppositeDirection, CallID, ConfID, FeatureID, IgnoreLeg)
        Return ReturnLeg IsNot Nothing
    End Function
    ''' <summary>
    ''' Returns the first leg, in list order, that passes every active filter, or Nothing. Filters
    ''' switch off at their defaults: a direction with numeric value 0, a CallID of -1 or less, an
    ''' empty ConfID or FeatureID, and no IgnoreLeg. With FindOppositeDirection, LegAnswer searches
    ''' for LegOriginate and any other direction searches for LegAnswer.
    ''' </summary>
    Private Function GetLegForType(ByVal Legs As List(Of CiscoIosCallLeg), ByVal LegType As LegTypeEnum, Optional ByVal LegDirection As LegDirectionEnum = LegDirectionEnum.LegUnknown, Optional ByVal FindOppositeDirection As Boolean = False, Optional ByVal CallID As Integer = -1, Optional ByVal ConfID As String = "", Optional ByVal FeatureID As String = "", Optional ByVal IgnoreLeg As CiscoIosCallLeg = Nothing) As CiscoIosCallLeg
        Dim FindDirection As LegDirectionEnum = If(FindOppositeDirection, If(LegDirection = LegDirectionEnum.LegAnswer, LegDirectionEnum.LegOriginate, LegDirectionEnum.LegAnswer), LegDirection)
        For Each ThisLeg As CiscoIosCallLeg In Legs
            ' IgnoreLeg is compared by reference, so an equal but separate leg object still
            ' matches.
            If IgnoreLeg Is Nothing OrElse ThisLeg IsNot IgnoreLeg Then
                If ThisLeg.GetLegType = LegType Then
                    If CInt(LegDirection) = 0 OrElse ThisLeg.GetDirection = FindDirection Then
                        If CallID <= -1 OrElse ThisLeg.GetCallID() = CallID Then
                            If ConfID = "" OrElse ThisLeg.GetConfID = ConfID Then
                                If Not FeatureID.IsNotEmpty OrElse ThisLeg.GetW(CallLegField.FeatureField4) = FeatureID Then
                                    Return ThisLeg
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Sorts Legs in place and returns that same list, not a copy. List.Sort is not stable, so legs
    ''' with equal feature IDs may end up in any order.
    ''' </summary>
    Private Function GetSortedLegsByFeatureID() As List(Of CiscoIosCallLeg)
        Legs.Sort(Function(x As CiscoIosCallLeg, y As CiscoIosCallLeg) x.GetFeatureID().CompareTo(y.GetFeatureID()))
        Return Legs
    End Function
    ''' <summary>
    ''' Moves every leg of LegType on CallID, in any direction, from col to dstLegs. Each leg is
    ''' removed before the next search, so the loop never finds it twice. Returns True when at least
    ''' one leg moved.
    ''' </summary>
    Private Function AddRelatedLegs(ByVal col As List(Of CiscoIosCallLeg), ByVal LegType As LegTypeEnum, ByVal CallID As Integer, ByVal dstLegs As List(Of CiscoIosCallLeg)) As Boolean
        Dim RetVal As Boolean = False
        Dim TheLeg As CiscoIosCallLeg = Me.GetLegForType(col, LegType, LegDirectionEnum.LegUnknown, False, CallID)
        While TheLeg IsNot Nothing
            dstLegs.Add(TheLeg)
            col.Remove(TheLeg)
            TheLeg = Me.GetLegForType(col, LegType, LegDirectionEnum.LegUnknown, False, CallID)
            RetVal = True
        End While
        Return RetVal
    End Function
End Class
