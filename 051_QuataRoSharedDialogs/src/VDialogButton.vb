''' <summary>
''' Describes one dialog button: either a VDialogResult alone, or custom text paired with a result
''' or with a Click handler, plus whether to show the elevation icon. Click can only be raised
''' through RaiseClick, from code inside this assembly.
''' </summary>
Public Class VDialogButton
    ''' <summary>
    ''' Result-only form: UseCustomText stays False, Text stays Nothing and ShowElevationIcon is
    ''' False.
    ''' </summary>
    Public Sub New(ByVal vDialogResult As VDialogResult)
        Me.VDialogResult = vDialogResult
    End Sub

    Public Sub New(ByVal vDialogResult As VDialogResult, ByVal showElevationIcon As Boolean)
        Me.VDialogResult = vDialogResult
        Me.ShowElevationIcon = showElevationIcon
    End Sub

    ''' <summary>
    ''' Handler form: the result is forced to None, so the button is identified by its text and the
    ''' wired click delegate rather than by a result.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal click As EventHandler)
        Me.UseCustomText = True
        Me.Text = text
        Me.VDialogResult = VDialogResult.None
        AddHandler Me.Click, click
    End Sub

    Public Sub New(ByVal text As String, ByVal click As EventHandler, ByVal showElevationIcon As Boolean)
        Me.UseCustomText = True
        Me.Text = text
        Me.VDialogResult = VDialogResult.None
        AddHandler Me.Click, click
        Me.ShowElevationIcon = showElevationIcon
    End Sub

    ''' <summary>
    ''' Text with a result: no Click handler is attached here, though one can still be added to the
    ''' Click event later.
    ''' </summary>
    Public Sub New(ByVal vDialogResult As VDialogResult, ByVal text As String)
        Me.UseCustomText = True
        Me.Text = text
        Me.VDialogResult = vDialogResult
    End Sub

    Public Sub New(ByVal vDialogResult As VDialogResult, ByVal text As String, ByVal showElevationIcon As Boolean)
        Me.UseCustomText = True
        Me.Text = text
        Me.VDialogResult = vDialogResult
        Me.ShowElevationIcon = showElevationIcon
    End Sub

    Public Property UseCustomText As Boolean
    Public Property Text As String
    Public Property VDialogResult As VDialogResult
    Public Property ShowElevationIcon As Boolean
    Public Event Click As EventHandler
    ''' <summary>
    ''' Friend, so only this assembly can fire Click; sender and e are forwarded unchanged to each
    ''' attached handler, and nothing happens if none is attached.
    ''' </summary>
    Friend Sub RaiseClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Click(sender, e)
    End Sub
End Class
