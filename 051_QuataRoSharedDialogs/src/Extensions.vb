''' <summary>
''' Helper functions for the dialog code in this assembly. They pick between two values, turn a
''' VDialogResult into a localized button caption or a standard WinForms DialogResult, and convert a
''' MessageBoxDefaultButton into a VDialogDefaultButton. HideModuleName lets callers use these names
''' without the module prefix.
''' </summary>
<HideModuleName()> _
Friend Module Extensions
    ''' <summary>
    ''' The name is bracketed because If is a keyword. As with any method call, both TruePart and
    ''' FalsePart are evaluated before the choice is made, so neither one is skipped.
    ''' </summary>
    Public Function [If](Of T)(ByVal Expression As Boolean, ByVal TruePart As T, ByVal FalsePart As T) As T
        If Expression Then Return TruePart Else Return FalsePart
    End Function

    ''' <summary>
    ''' Captions come from the vdialogdata resources. Any value not listed here, including an
    ''' unknown or combined value, falls back to NoneText.
    ''' </summary>
    Public Function GetButtonName(ByVal button As VDialogResult) As String
        Select Case button
            Case VDialogResult.Abort : Return My.Resources.vdialogdata.AbortText
            Case VDialogResult.Cancel : Return My.Resources.vdialogdata.CancelText
            Case VDialogResult.Close : Return My.Resources.vdialogdata.CloseText
            Case VDialogResult.Continue : Return My.Resources.vdialogdata.ContinueText
            Case VDialogResult.Ignore : Return My.Resources.vdialogdata.IgnoreText
            Case VDialogResult.No : Return My.Resources.vdialogdata.NoText
            Case VDialogResult.NoToAll : Return My.Resources.vdialogdata.NoToAllText
            Case VDialogResult.OK : Return My.Resources.vdialogdata.OKText
            Case VDialogResult.Retry : Return My.Resources.vdialogdata.RetryText
            Case VDialogResult.Yes : Return My.Resources.vdialogdata.YesText
            Case VDialogResult.YesToAll : Return My.Resources.vdialogdata.YesToAllText
            Case Else : Return My.Resources.vdialogdata.NoneText
        End Select
    End Function

    ''' <summary>
    ''' The extra results are folded onto the closest standard result. Close becomes Cancel, NoToAll
    ''' becomes No, Continue becomes OK, and YesToAll becomes Yes, so a caller that checks for
    ''' DialogResult.Yes also accepts YesToAll.
    ''' </summary>
    Public Function MakeDialogResult(ByVal Result As VDialogResult) As DialogResult
        Select Case Result
            Case VDialogResult.Abort : Return DialogResult.Abort
            Case VDialogResult.Cancel, VDialogResult.Close : Return DialogResult.Cancel
            Case VDialogResult.Ignore : Return DialogResult.Ignore
            Case VDialogResult.No, VDialogResult.NoToAll : Return DialogResult.No
            Case VDialogResult.OK, VDialogResult.Continue : Return DialogResult.OK
            Case VDialogResult.Retry : Return DialogResult.Retry
            Case VDialogResult.Yes, VDialogResult.YesToAll : Return DialogResult.Yes
            Case Else : Return DialogResult.None
        End Select
    End Function

    ''' <summary>
    ''' Only the first three buttons have a match here. Any other value yields None, so no button is
    ''' the default.
    ''' </summary>
    Public Function MakeVDialogDefaultButton(ByVal DefaultButton As MessageBoxDefaultButton) As VDialogDefaultButton
        Select Case DefaultButton
            Case MessageBoxDefaultButton.Button1 : Return VDialogDefaultButton.Button1
            Case MessageBoxDefaultButton.Button2 : Return VDialogDefaultButton.Button2
            Case MessageBoxDefaultButton.Button3 : Return VDialogDefaultButton.Button3
            Case Else : Return VDialogDefaultButton.None
        End Select
    End Function

End Module
