' Says whether a file's first row holds column headers or data; ColumnHeaders is the default.
Namespace Model.FixedText
Public Enum EnumFirstRowContent
    ColumnHeaders = 0
    Data = 1
End Enum
End Namespace
