Imports System.Drawing

''' <summary>
''' 16x16 status images, loaded from DialogResources once and shared by all callers. Disposing
''' one would break every other user of it.
''' </summary>
Public Module VDialogSmallIcon
    Public ReadOnly Question As Image = DialogResources.Question_16x16
    Public ReadOnly Information As Image = DialogResources.Information_16x16
    Public ReadOnly Warning As Image = DialogResources.Warning_16x16
    Public ReadOnly [Error] As Image = DialogResources.Error_16x16
    Public ReadOnly Security As Image = DialogResources.Security_16x16
    Public ReadOnly SecuritySuccess As Image = DialogResources.SecuritySuccess_16x16
    Public ReadOnly SecurityQuestion As Image = DialogResources.SecurityQuestion_16x16
    Public ReadOnly SecurityWarning As Image = DialogResources.SecurityWarning_16x16
    Public ReadOnly SecurityError As Image = DialogResources.SecurityError_16x16
End Module
