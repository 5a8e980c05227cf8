''' <summary>
''' Combinable record flags. Each nonzero member is a distinct single bit from 1 up to &amp;H80000,
''' so values can be OR'ed together and tested one by one.
''' </summary>
<Flags>
Public Enum RecordFlags As UInteger
    None = 0
    CallRecord = 1
    Fau = 2
    Fais = 4
    Successful = 8
    ChargingByMeters = 16
    Ama = 32
    ImmediateAma = 64
    DetailedBilling = 128
    Omob = 256
    Tmob = 512
    Pmob = 1024
    ImmediatePmob = 2048
    ReversedCharging = 4096
    CentrexCall = 8192
    PrepaidCall = 16384
    Statistics = &H8000
    OnlineAccountingFailed = &H10000
    reserved1 = &H20000
    reserved2 = &H40000
    reserved3 = &H80000
End Enum
