''' <summary>
''' Stages of a data source connection; Unknown is the default, 0.
''' </summary>
Public Enum DataSourceConnectionState
    Unknown
    Closed
    Connecting
    Authenticating
    Connected
End Enum
