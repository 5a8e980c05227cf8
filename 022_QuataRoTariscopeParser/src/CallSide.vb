Public Enum CallSide As UInteger
    ' -- IMPORTANT --
    ' -- DO NOT ADD ADDITIONAL ROWS IN THIS ENUM!
    ' -- This type must be in sync with the same type reported into the database!
    OriginSide = 0
    TerminatingSide = 1
End Enum

''' <summary>
''' There are two value ranges. Top-level fields use 100 to 134, and the sub-fields and generated
''' fields use 0 to 31. The ranges must not overlap.
''' </summary>
Public Enum FieldType As UInteger
    ' -- IMPORTANT --
    ' -- DO NOT ADD ADDITIONAL ROWS IN THIS ENUM!
    ' -- This type must be either completely in sync with the same type reported into the database,
    ' -- where the value for the fields are defined!
    CalledNumber = 100
    CallAcceptingParty = 101
    StartDateTime = 102
    EndDateTime = 103
    ChargingUnits = 104
    BasicService = 105
    SupplementaryServiceOfCallingParty = 106
    SupplementaryServiceOfCalledParty = 107
    SubscriberControlInput = 108
    DialedDigits = 109
    OriginCategory = 110
    TariffDirection = 111
    FailureCause = 112
    IncomingTrunkData = 113
    OutgoingTrunkData = 114
    CallDuration = 115
    CheckSum = 116
    BusinessGroupId = 117
    CarrierAccessCode = 118
    OriginalCallingPartyNumber = 119
    PrepaidAccountRechargeData = 120
    CallReleaseCause = 121
    ChargeBandNumber = 122
    CommonCallId = 123
    DurationsBeforeAnswer = 124
    VoipInfo = 125
    AmountTransferredData = 126
    IpAddresses = 127
    VoipInfoNew = 128
    AmountTransferredDataNew = 129
    ControlData = 130
    NewDestinationNumber = 131
    QoSVoipData = 132
    AdditionalCentrexData = 133
    AdditionalStatisticsData = 134

    ' Fields extracted from QoSVoipData:
    RTPPayloadType = 0
    ''' <summary>
    ''' Inside FieldType, an unqualified CallSide means this member, not the CallSide enum.
    ''' </summary>
    CallSide = 1
    MaxJitterBuffer = 2
    TxBandWidth = 3
    RxBandWidth = 4
    TxPacketisationPeriod = 5
    RxPacketisationPeriod = 6
    TxCodec = 7
    RxCodec = 8
    AverageLatency = 9
    AverageJitter = 10
    LostPackets = 11
    TxOctets = 12
    RxOctets = 13
    TxPackets = 14
    RxPackets = 15
    TxPackPeriod = 16
    RxPackPeriod = 17

    ' Fields extracted from AdditionalCentrexData:
    InChannel = 18
    InPort = 19
    InModule = 20
    InTrunk = 21
    InTrunkGroup = 22
    OutChannel = 23
    OutPort = 24
    OutModule = 25
    OutTrunk = 26
    OutTrunkGroup = 27

    ' Generated fields:
    NewExpirationDate = 28
    NewPrepaidAccountBalance = 29
    NumberNewChargingUnits = 30
    ''' <summary>
    ''' List all the supplementary services contained into SupplementaryServiceOfCallingNumber/SupplementaryServiceOfCallingNumber
    ''' </summary>
    RequirementType = 31
End Enum

''' <summary>
''' This is separate from the RecordTypeEnum that the parsers assign to CallItem.RecordType.
''' </summary>
Public Enum RecordType As Byte
    CDR = &HC8
    DATETIME_LABEL = &HD2
    LOSTRECORDS = &HD3
    RestartStation = &HD4
End Enum

''' <summary>
''' Numbering starts at 1, so a default Sequence value of 0 matches no member.
''' </summary>
Public Enum Sequence
    SingleRecord = 1
    FirstRecord = 2
    IntermediateRecord = 3
    LastRecord = 4
End Enum


Public Enum VoIPPayloadType As UInteger
    Undefined = 0
    Audio = 1
    Data = 2
    Fax = 3
End Enum

''' <summary>
''' The values are not contiguous, and FaxT38 is 129. Convert by value, never by position.
''' </summary>
Public Enum VoIPAudioCodec As UInteger
    Undefined = 0
    G711Alaw64k = 8
    G711Ulaw64k = 9
    G728 = 66
    G729 = 67
    G729annexA = 68
    G729wAnnexB = 70
    G729AnnexAwAnnexB = 71
    GsmFullRate = 72
    G7231A5_3k = 80
    G7231A6_3k = 81
    FaxT38 = &H81
End Enum

Public Enum ChargeStatus As Integer
    Undefined = 0
    Charge = 1
    NoCharge = 2
End Enum

Friend Enum enumDataFormat
    Unknown = 0
    TextCsv = 1
    Custom = 100
End Enum

''' <summary>
''' INTERN is 0, so an unset value reads as INTERN.
''' </summary>
Public Enum OpenScapeConnType
    INTERN
    INCO
    OUTGO
End Enum
