' Gives each named call-leg field a fixed integer value. The names mix casing and underscore
' styles and must be used exactly as spelled.
Namespace CiscoIos
''' <summary>
''' The values have gaps and must stay as written. There are 45 members, but the highest value is
''' 125.
''' </summary>
Public Enum CallLegField
    UnixTime = 0
    CallID = 1
    CdrType = 2
    LegType = 3
    GatewayCallID = 4
    PeerAddress = 5
    PeerSubAddress = 6
    SetupTime = 7
    AlertTime = 8
    ConnectTime = 9
    DisconnectTime = 10
    DisconnectCause = 11
    DisconnectText = 12
    CallOrigin = 13
    ''' <summary>
    ''' The values jump from CallOrigin's 13 to 16 here, so you can't work out a member's value from
    ''' where it sits in the list.
    ''' </summary>
    PacketsOut = 16
    CallingUser = 20
    Clid = 21
    Dnis = 22
    CodecRate = 34
    Override_session_time = 67
    RemoteMediaGwIP = 71
    Out_trunkgroup_label = 81
    In_trunkgroup_label = 84
    gw_rxd_cdn = 93
    gw_rxd_cgn = 94
    gw_final_xlated_cgn = 99
    gw_final_xlated_rdn = 100
    gw_collected_cdn = 103
    In_intrfc_desc = 107
    Out_intrfc_desc = 108
    SessionProtocol = 109
    FeatureType = 112
    ''' <summary>
    ''' There is no FeatureField1, so FeatureField2 comes straight after FeatureType. FeatureType
    ''' through FeatureField13 then run without gaps from 112 to 124.
    ''' </summary>
    FeatureField2 = 113
    FeatureField3 = 114
    FeatureField4 = 115
    FeatureField5 = 116
    FeatureField6 = 117
    FeatureField7 = 118
    FeatureField8 = 119
    FeatureField9 = 120
    FeatureField10 = 121
    FeatureField11 = 122
    FeatureField12 = 123
    FeatureField13 = 124
    authCodeDescription = 125
End Enum
End Namespace
