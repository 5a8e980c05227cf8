Imports System.ComponentModel

''' <summary>
''' Unknown uses its own name as the description key, and the other members use a
''' "CallDirection_" prefix.
''' </summary>
<TypeConverter(GetType(EnumLocalizer.EnumTypeConverter))>
Public Enum CallDirection
    <LocalizedDescription(NameOf(Unknown))>
    Unknown = 0
    <LocalizedDescription("CallDirection_Internal")>
    Internal = 1
    <LocalizedDescription("CallDirection_Incoming")>
    Incoming = 2
    <LocalizedDescription("CallDirection_Outgoing")>
    Outgoing = 3
    <LocalizedDescription("CallDirection_Transit")>
    Transit = 4
End Enum

''' <summary>
''' An unassigned field of this type is Never (0), not DontCreate (-1).
''' </summary>
<TypeConverter(GetType(EnumLocalizer.EnumTypeConverter))>
Public Enum AutoCreatePeriod
    DontCreate = -1
    Never = 0
    EveryDay = 1
    EveryWeek = 2
    EveryMonth = 3
    EveryYear = 4
    EveryImport = 5
    FixedSizeChunk = 6
End Enum

''' <summary>
''' Values are explicit and not contiguous. Callsplit and CallsplitCisco lie far outside the
''' range of the others. Casting an unlisted number gives a value with no name or description.
''' </summary>
<TypeConverter(GetType(EnumLocalizer.EnumTypeConverter))>
Public Enum EnumTerminateReason
    <LocalizedDescription(NameOf(Unknown))>
    Unknown = 0
    <LocalizedDescription(NameOf(UnassignedNumber))> 'The destination request cannot be honored because the destination is functioning correctly but is not assigned to any customer.
    UnassignedNumber = 1      '([xx-01])
    <LocalizedDescription(NameOf(NoRouteToSpecifiedTransitNetwork))> 'The Call has been routed to an unrecognized transit network
    NoRouteToSpecifiedTransitNetwork = 2
    <LocalizedDescription(NameOf(NoRouteToDestination))> 'The destination translation has failed
    NoRouteToDestination = 3
    <LocalizedDescription(NameOf(SendSpecialInformationTone))> 'The destination code may be obsolote.
    SendSpecialInformationTone = 4                        'return appropriate tone
    <LocalizedDescription(NameOf(MisdialedTrunkPrefix))> 'The destination code has been MisDialed
    MisdialedTrunkPrefix = 5                              'MDT
    <LocalizedDescription(NameOf(ChannelUnacceptable))> 'The Channel is in the Channel Off-Line. (For Example maintenance)
    ChannelUnacceptable = 6                               '([xx-07])
    <LocalizedDescription(NameOf(CallAwardedAndDeliveredInAnEstablishedChannel))> 'The Call has been awarded on a dedicated channel
    CallAwardedAndDeliveredInAnEstablishedChannel = 7     '([xx-08])
    <LocalizedDescription(NameOf(NumberPorted))> 'The called number exists but has been ported ("PRIVATE")
    NumberPorted = 14            '([xx-13])
    <LocalizedDescription(NameOf(NormalCallClearing))> 'The call has been terminated by one of the end situations. This is the normal cause of termination of a call.
    NormalCallClearing = 16                               '([xx-15])
    <LocalizedDescription(NameOf(UserBusy))> 'The usual reason for a busy tone
    UserBusy = 17                                         '([xx-16])
    <LocalizedDescription(NameOf(NoUserResponding))> 'The destination has alerted ring, but no an answer has been awarded to the cause
    NoUserResponding = 18                                 '([xx-17])
    <LocalizedDescription(NameOf(NoAnswerUserAlterted))> 'The UsrINFO message has been sent to the called equipment but no an answer has been given
    NoAnswerUserAlterted = 19                             '([xx-18])
    <LocalizedDescription(NameOf(SubscriberAbsent))> 'The destination equipment is out of service for a definite interval
    SubscriberAbsent = 20                                 '([xx-19])
    <LocalizedDescription(NameOf(CallRejected))> 'The channel is rejected
    CallRejected = 21                                     '([xx-20])
    <LocalizedDescription(NameOf(NumberChanged))> 'The destination code has been changed
    NumberChanged = 22                                    '([xx-21])
    <LocalizedDescription(NameOf(RoutingError))> 'Redirection of the call is rejected
    RoutingError = 25                                     '([xx-24])
    <LocalizedDescription(NameOf(NonSelectedUserClearing))> 'The destination party in alerting or connected condition has released
    NonSelectedUserClearing = 26                          '([xx-25])
    <LocalizedDescription(NameOf(Destinationoutoforder))> 'The destination code is incorrect
    Destinationoutoforder = 27                            '([xx-26])
    <LocalizedDescription(NameOf(InvalidNumberFormat))> 'This value is similar to 0x001C except that the error is not normal
    InvalidNumberFormat = 28                              '([xx-27])
    <LocalizedDescription(NameOf(FacilitiesRejected))> 'The communication SS network did not recognize the supplementary service facilities parameters
    FacilitiesRejected = 29                               '([xx-28])
    <LocalizedDescription(NameOf(NormalUnspecified))> 'The destination requested is a repetition without a nonnormal condition. (Normally corresponds to BUSY)
    NormalUnspecified = 31                                '([xx-30])
    <LocalizedDescription(NameOf(NoChannelAvailable))> 'No equipment (like channel), not even reserved something error that has yet occurred. That is only when the end situation is not defined.
    NoChannelAvailable = 34                               '([xx-33])
    <LocalizedDescription(NameOf(NetworkOutOfOrder))> 'The RTCP could not send a data item because of a network problem
    NetworkOutOfOrder = 38                                '([xx-37])?
    <LocalizedDescription(NameOf(TemporaryFailure))> 'A temporary congestion occurred in the network and the connection cannot continue
    TemporaryFailure = 41                                 '([xx-40])
    ''' <summary>
    ''' The key is the literal "CallSplit", which differs in case from the member name.
    ''' </summary>
    <LocalizedDescription("CallSplit")> 'The call is split
    Callsplit = 126
    <LocalizedDescription(NameOf(ChannelNotAvailable))> 'There is error in the signal that deal with the physical resource like channel.
    ChannelNotAvailable = 44        '([xx-43])
    ' подписан на терминейтед
    <LocalizedDescription("CallSplitCisco")> 'The call been transfered
    CallsplitCisco = 393216
    ' Q.850 causes that the Cisco IOS parser reads from gateway records.
    <LocalizedDescription(NameOf(BearerCapabilityNotAuthorized))> 'The requested bearer capability is not authorized
    BearerCapabilityNotAuthorized = 57
    <LocalizedDescription(NameOf(BearerCapabilityNotAvailable))> 'The requested bearer capability is not available now
    BearerCapabilityNotAvailable = 58
    <LocalizedDescription(NameOf(RequestedCallIdentityCleared))> 'The call having the requested call identity has been cleared
    RequestedCallIdentityCleared = 86
    <LocalizedDescription(NameOf(RecoveryOnTimerExpiry))> 'A procedure timer expired
    RecoveryOnTimerExpiry = 102
End Enum

''' <summary>
''' No TypeConverter or descriptions are attached, so these values are not localized.
''' </summary>
Public Enum ActiveConnectionStatus
    Undefined = 0
    Dialing = 1
    Ringing = 2
    Connected = 3
    Hold = 4
    Held = 5
    Closed = 6
End Enum

''' <summary>
'''  Possible record types
''' </summary>
<TypeConverter(GetType(EnumLocalizer.EnumTypeConverter))>
Public Enum RecordTypeEnum
    ''' <summary>
    ''' Only Transfer may have parent calls, per the notes below.
    ''' </summary>
    <LocalizedDescription(NameOf(Unknown))>
    Unknown = 0
    <LocalizedDescription("RecordType_Regular")>
    Regular = 1     'A single simple regular connection
    <LocalizedDescription("RecordType_Transfer")>
    Transfer = 2    'A single call re-tied to a new destination; only this type has parent calls
    <LocalizedDescription("RecordType_Conference")>
    Conference = 3  'A call with several connections (parties), has no parent calls
    <LocalizedDescription("RecordType_NotAnswered")>
    NotAnswered = 4 'A single call that has never been answered; has no parent calls and no termconnids; 
    <LocalizedDescription("RecordType_Realtime")>
    Realtime = 5    'A single call (not counted; for sessions it is aggregated to SESSION_RT)
    <LocalizedDescription("RecordType_Imported")>
    Imported = 6    'A call has been imported (not counted)
    <LocalizedDescription("RecordType_DataFlow")>
    DataFlow = 7    'This call is for AvayaIQ data; this call is counted to SESSION_TRFDATA
    <LocalizedDescription("RecordType_ACD")>
    ACD = 8
    <LocalizedDescription("RecordType_ACDTransfer")>
    ACDTransfer = 9
    <LocalizedDescription("RecordType_ACDConference")>
    ACDConference = 10
    <LocalizedDescription("RecordType_VoIP")>
    VoIP = 11
    <LocalizedDescription("RecordType_TextMessage")>
    TextMessage = 12
End Enum

''' <summary>
''' Realtime record types are not counted, so a call type only matters for counted records.
''' </summary>
<TypeConverter(GetType(EnumLocalizer.EnumTypeConverter))>
Public Enum EnumCallType
    <LocalizedDescription(NameOf(Unknown))>
    Unknown = 0
    <LocalizedDescription("CallType_Internal")>
    Internal = 1
    <LocalizedDescription("CallType_Incoming")>
    Incoming = 2
    <LocalizedDescription("CallType_Local")>
    Local = 3
    <LocalizedDescription("CallType_National")>
    National = 4
    <LocalizedDescription("CallType_International")>
    International = 5
    <LocalizedDescription("CallType_Mobile")>
    Mobile = 6
    <LocalizedDescription("CallType_Transit")>
    Transit = 7
    <LocalizedDescription("CallType_CallStart")>
    CallStart = 8
    <LocalizedDescription("CallType_DataTransferTraffic")>
    DataTransferTraffic = 9     'DataFlow
    ''' <summary>
    ''' No description is attached, so this value has no localized text.
    ''' </summary>
    DataTransferDuration = 10
    <LocalizedDescription("CallType_VoIP")>
    VoIP = 11       'Record type 11: a VoIP call
    <LocalizedDescription("CallType_Corporate")>
    Corporate = 12  'An incoming call with a destination number of an internal subscriber; there is no outgoing call
    <LocalizedDescription("CallType_SMS")>
    SMS = 13        'Record type 12: text message SMS call
    <LocalizedDescription("CallType_MMS")>
    MMS = 14        'record type 13: MMS message
    Outgoing = 15   'An outgoing call whose line is read from the originator
    ''' <summary>
    ''' Marks "keep the existing call type". It is negative so it cannot clash with a real type.
    ''' </summary>
    NotOverride = -1
End Enum

#Region " Enums for Class Type "
<TypeConverter(GetType(EnumLocalizer.EnumTypeConverter))>
Public Enum TariscopeViewType
    Empty = 0
    Calls = 1                          ' Tariscope View to show calls
    IPTraffic = 2                       ' Tariscope View to show IPTraffic
    Services = 3
    Abonents = 4
End Enum

#Region "Class definitions"

Public Interface ITariscopeViewManager

    Function Read() As FilterGridView
    Sub Save()
    Sub Delete()
    Function Exist() As Boolean
    Sub Rename(newName As String)
    Sub Move(newPath As String)
End Interface

Public Interface ITariscopeFilterManager
    Function Read(filter As FilterInfo) As FilterInfo
    Function Enumerate() As IEnumerable(Of FileInfoBase)
    Sub Save(filter As FilterInfo)
    Sub Rename(oldName As String, newName As String)
    Sub Delete(filterName As String)
    Function Exists(filterName As String) As Boolean
End Interface

#End Region

''' <summary>
''' Unknown is 0, so an unset result reads as Unknown, not Success or Fail.
''' </summary>
Public Enum MediationActionResult
    Unknown = 0
    Success = 1
    Fail = 2
End Enum

#End Region

#Region " Enums for Subscriber service "

''' <summary>
''' Values are implicit, 0 to 6 in declaration order. Inserting a member in the middle renumbers
''' everything after it.
''' </summary>
Public Enum MediationActionType
    ConnectDataSource
    DisconnectDataSource
    SubscriberCosChanged
    DepartmentCosChanged
    PeriodicAction
    NewCall
    DatabaseUnavailable
End Enum

''' <summary>
''' OperandIsNULL is 0, so a condition whose Operand was never set tests for NULL.
''' </summary>
Public Enum MediationConditionOperand
    OperandIsNULL = 0
    OperandIsNotNull = 1
    OperandEquals = 2
    OperandNotEquals = 3
    OperandGreater = 4
    OperandGreaterEquals = 5
    OperandLess = 6
    OperandLessEquals = 7
End Enum

#End Region

''' <summary>
''' Unknown is 0, so an unset limit type reads as Unknown.
''' </summary>
Public Enum RealtimeLimitingType
    Unknown = 0
    Balance = 1
    SingleCallMoney = 2
    SingleCallDuration = 3
    CallCategoryMoney = 4
    CallCategoryDuration = 5
End Enum
