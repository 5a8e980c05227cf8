' Names file formats; None, at zero, is the default value.
Namespace Model.FixedText
Public Enum EnumFileFormat
    None = 0
    Excel = 1
    CSV = 2
    DBF = 3
    MDB = 4
    MDF = 5
    Text = 6
    Custom = 7
End Enum
End Namespace
