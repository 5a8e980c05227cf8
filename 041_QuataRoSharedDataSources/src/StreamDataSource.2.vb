Public Enum DataSourceConnectionState
    Unknown
    Closed
    Connecting
    Authenticating
    Connected
End Enum

''' <summary>
''' Values run 0 to 3, not bit flags: SendData Or ReceiveData gives 3, equal to Immediate.
''' </summary>
Public Enum StreamDataSourceCaps
    Settings
    SendData
    ReceiveData
    Immediate
End Enum
