' Lists leg kinds from TWC to RESUME_CALL; None, at zero, is the default.
Namespace CiscoIos
Public Enum LegTypeEnum
    None = 0
    TWC = 1
    BXFER = 2
    CFA = 3
    CFBY = 4
    CFNA = 5
    CXFER = 6
    HOLD = 7
    RESUME_CALL = 8
End Enum
End Namespace
