Imports System.Drawing

''' <summary>
''' 16x16 status images, loaded from vdialogdata once and shared by all callers. Disposing
''' one would break every other user of it.
''' </summary>
Public Module VDialogSmallIcon
    Public ReadOnly Question As Image = My.Resources.vdialogdata.SmallQuestion
    Public ReadOnly Information As Image = My.Resources.vdialogdata.SmallInformation
    Public ReadOnly Warning As Image = My.Resources.vdialogdata.SmallWarning
    Public ReadOnly [Error] As Image = My.Resources.vdialogdata.SmallError
    Public ReadOnly Security As Image = My.Resources.vdialogdata.SmallSecurity
    Public ReadOnly SecuritySuccess As Image = My.Resources.vdialogdata.SmallSecuritySucess
    Public ReadOnly SecurityQuestion As Image = My.Resources.vdialogdata.SmallSecurityQuestion
    Public ReadOnly SecurityWarning As Image = My.Resources.vdialogdata.SmallSecurityWarning
    Public ReadOnly SecurityError As Image = My.Resources.vdialogdata.SmallSecurityError
End Module
