Namespace Model.FixedText
Public Enum EnumRowDelimiter
    ''' <summary>
    ''' CRLF is zero, so an unset delimiter means CRLF.
    ''' </summary>
    CRLF = 0
    CR = 1
    LF = 2
    NULL = 3
End Enum
End Namespace
