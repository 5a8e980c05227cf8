''' <summary>
''' Key options numbered from LastName at 0 up to SingleRow at 5, with None set apart at -1.
''' </summary>
Public Enum AbonentsPrimaryKey
    None = -1
    LastName = 0
    FullName
    DN
    TN
    Description
    SingleRow
End Enum
