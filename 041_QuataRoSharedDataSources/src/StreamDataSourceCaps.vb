''' <summary>
''' Plain values, not bit flags: SendData Or ReceiveData gives 3, equal to Immediate.
''' </summary>
Public Enum StreamDataSourceCaps
    Settings
    SendData
    ReceiveData
    Immediate
    HasOpenMethod
    HasCloseMethod
    OpenNeededBeforeSend
    ListenOnly
    IsFetcher
    CanAppend
    Custom
    [Single]
    TextSupport
End Enum
