' Names a leg's protocol kind; ProtocolUnknown, at zero, is the default.
Namespace CiscoIos
Public Enum LegProtocolTypeEnum
    ProtocolUnknown = 0
    ProtocolTelephony = 1
    ProtocolVoip = 2
    ProtocolMmoip = 3
    ProtocolFrameRelay = 4
    ProtocolATM = 5
End Enum
End Namespace
