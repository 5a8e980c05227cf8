''' <summary>
''' A message box drawn by this library: its buttons take their captions and results from the
''' VDialogResult helpers, its image from vdialogdata and its sound from VDialogSound. Set the
''' properties and call Show, or call the shared Show as with MessageBox.
''' </summary>
Public Class VDialog

    Public Property WindowTitle As String
    Public Property Content As String
    Public Property MainIcon As VDialogIcon
    ''' <summary>
    ''' Buttons appear left to right in array order. Nothing shows no buttons, so the window can
    ''' only be closed, which gives Cancel.
    ''' </summary>
    Public Property Buttons As VDialogButton()
    ''' <summary>Details shown only after the user expands them.</summary>
    Public Property ExpandedInformation As String
    ''' <summary>True shows the details below the buttons, False between the content and the buttons.</summary>
    Public Property ExpandFooterArea As Boolean
    ''' <summary>
    ''' Nothing falls back to the vdialogdata texts for the toggle; an empty string is kept and
    ''' shows no text.
    ''' </summary>
    Public Property ExpandedControlText As String
    Public Property CollapsedControlText As String

    ''' <summary>
    ''' Builds a VDialog from MessageBox-style arguments, shows it, and turns the pressed button's
    ''' VDialogResult into a DialogResult through MakeDialogResult, e.g. YesNo with Question gives
    ''' Yes and No buttons with the Question image and sound.
    ''' </summary>
    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Dim results As VDialogResult()
        Select Case buttons
            Case MessageBoxButtons.OKCancel : results = {VDialogResult.OK, VDialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : results = {VDialogResult.Abort, VDialogResult.Retry, VDialogResult.Ignore}
            Case MessageBoxButtons.YesNoCancel : results = {VDialogResult.Yes, VDialogResult.No, VDialogResult.Cancel}
            Case MessageBoxButtons.YesNo : results = {VDialogResult.Yes, VDialogResult.No}
            Case MessageBoxButtons.RetryCancel : results = {VDialogResult.Retry, VDialogResult.Cancel}
            ' OK, and any value not listed, gives a single OK button.
            Case Else : results = {VDialogResult.OK}
        End Select

        ' In MessageBoxIcon, Asterisk, Exclamation and Hand share the values of Information,
        ' Warning and Error, so they map the same way; None stays None.
        Dim mainIcon As VDialogIcon = VDialogIcon.None
        Select Case icon
            Case MessageBoxIcon.Information : mainIcon = VDialogIcon.Information
            Case MessageBoxIcon.Question : mainIcon = VDialogIcon.Question
            Case MessageBoxIcon.Warning : mainIcon = VDialogIcon.Warning
            Case MessageBoxIcon.Error : mainIcon = VDialogIcon.Error
        End Select

        ' No ExpandedInformation is set here, so this path shows no details toggle.
        Dim dlg As New VDialog With {.Content = text, .WindowTitle = caption, .MainIcon = mainIcon,
                                     .Buttons = results.Select(Function(r) New VDialogButton(r)).ToArray()}
        Return MakeDialogResult(dlg.Show())
    End Function

    ''' <summary>
    ''' Shows the dialog modally and returns the result of the button pressed; closing the window
    ''' without a button gives Cancel.
    ''' </summary>
    Public Function Show() As VDialogResult
        ' An icon not listed, such as None, keeps no image and the Default sound, and the picture
        ' box is then hidden.
        Dim image As Image = Nothing
        Dim sound As ISound = VDialogSound.Default
        Select Case MainIcon
            Case VDialogIcon.Information : image = My.Resources.vdialogdata.Information : sound = VDialogSound.Information
            Case VDialogIcon.Question : image = My.Resources.vdialogdata.Question : sound = VDialogSound.Question
            Case VDialogIcon.Warning : image = My.Resources.vdialogdata.Warning : sound = VDialogSound.Warning
            Case VDialogIcon.Error : image = My.Resources.vdialogdata._Error : sound = VDialogSound.Error
            Case VDialogIcon.SecuritySuccess : image = My.Resources.vdialogdata.SecuritySuccess : sound = VDialogSound.Security
            Case VDialogIcon.SecurityQuestion : image = My.Resources.vdialogdata.SecurityQuestion : sound = VDialogSound.Security
            Case VDialogIcon.SecurityWarning : image = My.Resources.vdialogdata.SecurityWarning : sound = VDialogSound.Security
            Case VDialogIcon.SecurityError : image = My.Resources.vdialogdata.SecurityError : sound = VDialogSound.Security
            Case VDialogIcon.SecurityShield, VDialogIcon.SecurityShieldBlue, VDialogIcon.SecurityShieldGray : image = My.Resources.vdialogdata.Security : sound = VDialogSound.Security
        End Select

        ' Cancel stays the result unless a button click overwrites it, so closing the window any
        ' other way returns Cancel.
        Dim chosen As VDialogResult = VDialogResult.Cancel
        Using frm As New Form With {.Text = WindowTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                    .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
            ' Row 0 holds the image and content, row 1 the details when not in the footer, row 2
            ' the toggle and buttons, row 3 the footer details.
            Dim layout As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2, .RowCount = 4, .Padding = New Padding(10), .Dock = DockStyle.Fill}
            layout.Controls.Add(New PictureBox With {.Image = image, .SizeMode = PictureBoxSizeMode.AutoSize, .Visible = image IsNot Nothing}, 0, 0)
            ' A MaximumSize height of 0 means no height limit, so long text wraps at 420 pixels
            ' and grows downward.
            layout.Controls.Add(New Label With {.Text = Content, .AutoSize = True, .MaximumSize = New Size(420, 0), .Padding = New Padding(6)}, 1, 0)

            If Not String.IsNullOrEmpty(ExpandedInformation) Then
                Dim details As New TextBox With {.Text = ExpandedInformation, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                                                 .WordWrap = False, .Size = New Size(420, 120), .Visible = False}
                Dim collapsedText As String = If(CollapsedControlText, My.Resources.vdialogdata.CollapsedText)
                Dim expandedText As String = If(ExpandedControlText, My.Resources.vdialogdata.ExpandedText)
                Dim toggle As New Button With {.Text = collapsedText, .Image = My.Resources.vdialogdata.ChevronMore, .AutoSize = True,
                                               .TextImageRelation = TextImageRelation.ImageBeforeText, .FlatStyle = FlatStyle.Flat}
                toggle.FlatAppearance.BorderSize = 0
                ' One click flips the details' visibility and switches the caption and chevron to
                ' match, so the three always agree.
                AddHandler toggle.Click, Sub()
                                             details.Visible = Not details.Visible
                                             toggle.Text = If(details.Visible, expandedText, collapsedText)
                                             toggle.Image = If(details.Visible, My.Resources.vdialogdata.ChevronLess, My.Resources.vdialogdata.ChevronMore)
                                         End Sub
                layout.Controls.Add(toggle, 0, 2)
                ' In the footer the details stand below the buttons, else below the content.
                layout.Controls.Add(details, 0, If(ExpandFooterArea, 3, 1))
                ' The details span both columns, under the image as well as the content.
                layout.SetColumnSpan(details, 2)
            End If

            Dim pnlButtons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
            ' Nothing is treated as an empty array, so the loop adds no buttons.
            Dim dialogButtons As VDialogButton() = If(Buttons, New VDialogButton() {})
            ' Right to left, so the last button is added first and the first one stands leftmost.
            For i As Integer = dialogButtons.Length - 1 To 0 Step -1
                Dim b As VDialogButton = dialogButtons(i)
                ' UseCustomText picks b.Text; otherwise GetButtonName gives the caption for the
                ' button's result.
                Dim cmd As New Button With {.Text = If(b.UseCustomText, b.Text, GetButtonName(b.VDialogResult)), .AutoSize = True}
                If b.ShowElevationIcon Then
                    cmd.Image = VDialogSmallIcon.Security
                    cmd.TextImageRelation = TextImageRelation.ImageBeforeText
                End If
                ' b is declared inside the loop, so each handler keeps its own button. The result
                ' is stored before the button's click handlers run and the form closes.
                AddHandler cmd.Click, Sub(sender As Object, e As EventArgs)
                                          chosen = b.VDialogResult
                                          b.RaiseClick(b, e)
                                          frm.Close()
                                      End Sub
                pnlButtons.Controls.Add(cmd)
                ' i = 0 is the first button in the array, so Enter presses it.
                If i = 0 Then frm.AcceptButton = cmd
                ' The loop runs backwards, so if several buttons give Cancel, the last assignment
                ' wins, and that is the first of them in the array.
                If b.VDialogResult = VDialogResult.Cancel Then frm.CancelButton = cmd
            Next
            layout.Controls.Add(pnlButtons, 1, 2)
            frm.Controls.Add(layout)
            ' The sound plays before the modal loop starts.
            sound.Play()
            frm.ShowDialog()
        End Using
        ' ShowDialog has returned and the form is disposed; chosen holds whatever the last click
        ' stored.
        Return chosen
    End Function

End Class
