''' <summary>
''' How the SSH and SFTP clients sign in: the password alone, or the password followed by a
''' keyboard-interactive password prompt for servers that ask that way.
''' </summary>
Public Enum AuthMethodEnum
    PasswordFix = 0
    KeyboardInteractive = 1
End Enum
