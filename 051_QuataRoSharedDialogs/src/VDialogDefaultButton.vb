''' <summary>
''' Names button one through eleven as default, or None for no default.
''' </summary>
Public Enum VDialogDefaultButton
    None
    Button1
    Button2
    Button3
    Button4
    Button5
    Button6
    Button7
    Button8
    Button9
    Button10
    Button11
End Enum
