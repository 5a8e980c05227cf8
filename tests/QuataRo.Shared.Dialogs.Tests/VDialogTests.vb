Imports QuataRo.Shared.Dialogs

Public Class VDialogTests

    ''' <summary>Once the dialog is up, presses the button whose caption is given (or closes the window).</summary>
    Private Shared Function PressWhenShown(ByVal caption As String) As Timer
        ' Show blocks in a modal loop, and this WinForms timer ticks inside that loop. Polling
        ' every 100 ms lets the handler find the dialog once it is up.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The last open form is taken to be the dialog. Until it exists,
                               ' the tick returns and polling goes on.
                               Dim frm As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                               If frm Is Nothing Then Return
                               ' The timer stops before acting, so a later tick cannot press a
                               ' second time.
                               t.Stop()
                               If caption Is Nothing Then frm.Close() : Return
                               Dim all As New List(Of Control)
                               ' A breadth-first walk over the whole control tree finds buttons
                               ' that are nested in panels, not only direct children of the form.
                               Dim pending As New Queue(Of Control)({frm})
                               While pending.Count > 0
                                   Dim c = pending.Dequeue()
                                   all.Add(c)
                                   For Each child As Control In c.Controls : pending.Enqueue(child) : Next
                               End While
                               ' First throws when no button has the caption, which fails the
                               ' test.
                               all.OfType(Of Button)().First(Function(b) b.Text = caption).PerformClick()
                           End Sub
        t.Start()
        ' The timer is returned so that the caller's Using block disposes it after Show returns.
        Return t
    End Function

    <Fact>
    Public Sub Show_ReturnsThePressedButtonsResultAndRaisesItsClick()
        Dim clicked As Object = Nothing
        Dim no As New VDialogButton(VDialogResult.No, "Keep it")
        AddHandler no.Click, Sub(sender, e) clicked = sender
        Dim dlg As New VDialog With {.Content = "Delete?", .WindowTitle = "Test", .MainIcon = VDialogIcon.Question,
                                     .ExpandedInformation = "details", .Buttons = {New VDialogButton(VDialogResult.Yes), no}}
        ' Show must return the result of the custom button, No, and that button's Click handler
        ' must receive the button as sender.
        Using PressWhenShown("Keep it")
            Assert.Equal(VDialogResult.No, dlg.Show())
        End Using
        Assert.Same(no, clicked)
    End Sub

    <Fact>
    Public Sub SharedShow_ClosedWithoutAButton_GivesCancel()
        ' Closing the window without any button must give DialogResult.Cancel from the overload
        ' that takes MessageBox-style arguments.
        Using PressWhenShown(Nothing)
            Assert.Equal(DialogResult.Cancel, VDialog.Show("text", "Test", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning))
        End Using
    End Sub

End Class
