' Names a leg's direction, originate or answer; LegUnknown, at zero, is the default.
Namespace CiscoIos
Public Enum LegDirectionEnum
    LegUnknown = 0
    LegOriginate = 1
    LegAnswer = 2
End Enum
End Namespace
