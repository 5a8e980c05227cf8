''' <summary>
''' The direction the find dialog starts with.
''' </summary>
Public Enum SearchDirectionHint
    Up
    Down
End Enum
