''' <summary>
''' A message box drawn by this library: its buttons take their captions and results from the
''' VDialogResult helpers, its image from vdialogdata and its sound from VDialogSound.
''' </summary>
Public Class VDialog

    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Dim results As VDialogResult()
        Select Case buttons
            Case MessageBoxButtons.OKCancel : results = {VDialogResult.OK, VDialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : results = {VDialogResult.Abort, VDialogResult.Retry, VDialogResult.Ignore}
            Case MessageBoxButtons.YesNoCancel : results = {VDialogResult.Yes, VDialogResult.No, VDialogResult.Cancel}
            Case MessageBoxButtons.YesNo : results = {VDialogResult.Yes, VDialogResult.No}
            Case MessageBoxButtons.RetryCancel : results = {VDialogResult.Retry, VDialogResult.Cancel}
            Case Else : results = {VDialogResult.OK}
        End Select

        Dim image As Image = Nothing
        Dim sound As ISound = VDialogSound.Default
        Select Case icon
            Case MessageBoxIcon.Information : image = My.Resources.vdialogdata.Information : sound = VDialogSound.Information
            Case MessageBoxIcon.Question : image = My.Resources.vdialogdata.Question : sound = VDialogSound.Question
            Case MessageBoxIcon.Warning : image = My.Resources.vdialogdata.Warning : sound = VDialogSound.Warning
            Case MessageBoxIcon.Error : image = My.Resources.vdialogdata._Error : sound = VDialogSound.Error
        End Select

        Using frm As New Form With {.Text = caption, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                    .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
            Dim layout As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2, .RowCount = 2, .Padding = New Padding(10), .Dock = DockStyle.Fill}
            layout.Controls.Add(New PictureBox With {.Image = image, .SizeMode = PictureBoxSizeMode.AutoSize, .Visible = image IsNot Nothing}, 0, 0)
            layout.Controls.Add(New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(420, 0), .Padding = New Padding(6)}, 1, 0)
            Dim pnlButtons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
            ' Right to left, so the last button is added first and the first one stands leftmost.
            For i As Integer = results.Length - 1 To 0 Step -1
                Dim cmd As New Button With {.Text = GetButtonName(results(i)), .DialogResult = MakeDialogResult(results(i))}
                pnlButtons.Controls.Add(cmd)
                If i = 0 Then frm.AcceptButton = cmd
                If results(i) = VDialogResult.Cancel Then frm.CancelButton = cmd
            Next
            layout.Controls.Add(pnlButtons, 0, 1)
            layout.SetColumnSpan(pnlButtons, 2)
            frm.Controls.Add(layout)
            sound.Play()
            Return frm.ShowDialog()
        End Using
    End Function

End Class
