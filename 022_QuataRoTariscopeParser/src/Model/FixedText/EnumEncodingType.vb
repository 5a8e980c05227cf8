' Names text encodings; ANSI, at zero, is the default.
Namespace Model.FixedText
Public Enum EnumEncodingType
    ANSI = 0
    ASCII = 1
    Unicode = 2
    UTF7 = 3
    UTF8 = 4
    UTF32 = 5
End Enum
End Namespace
