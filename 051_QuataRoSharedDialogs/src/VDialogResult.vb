''' <summary>
''' Results a VDialogButton can carry; handler-only buttons use None.
''' </summary>
Public Enum VDialogResult
    None
    OK
    Cancel
    Close
    Yes
    No
    YesToAll
    NoToAll
    Abort
    Retry
    Ignore
    [Continue]
End Enum
