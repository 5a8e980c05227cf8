' Names the reasons a call is forwarded; CallForwardunknown, at zero, is the default.
Namespace CiscoIos
Public Enum CallForwardReasonEnum
    CallForwardunknown = 0
    CallForwardUncoditional = 1
    CallForwardBusy = 2
    CallForwardNoreply = 3
    CallForwardDeflection = 4
End Enum
End Namespace
