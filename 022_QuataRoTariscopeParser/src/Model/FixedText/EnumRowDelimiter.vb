Namespace Model.FixedText
''' <summary>
''' Numbered as the devices page's row-delimiter list posts them (CR 0, LF 1, CRLF 2, LFCR 3).
''' FileFormat sets CRLF as its default.
''' </summary>
Public Enum EnumRowDelimiter
    CR = 0
    LF = 1
    CRLF = 2
    LFCR = 3
    NULL = 4
End Enum
End Namespace
