''' <summary>
''' Dialog icon choices: standard status icons, security variants and shield colours.
''' </summary>
Public Enum VDialogIcon
    None
    Information
    Question
    Warning
    [Error]
    SecuritySuccess
    SecurityQuestion
    SecurityWarning
    SecurityError
    SecurityShield
    SecurityShieldBlue
    SecurityShieldGray
End Enum
