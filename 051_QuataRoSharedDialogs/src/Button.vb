' Reports a preferred size of the base width plus 24 and any image width, rounded down to a
' multiple of 25, and never smaller than 75 by 25.
Partial Friend Class Button

  Public Sub New()
    Me.InitializeComponent()
  End Sub

  Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
    proposedSize = MyBase.GetPreferredSize(proposedSize)
    proposedSize.Width = proposedSize.Width + 24
    If Me.Image IsNot Nothing Then
      proposedSize.Width = proposedSize.Width + Me.Image.Width
    End If
    ' For example, a base width of 60 becomes 84, which is then snapped down to 75.
    proposedSize.Width = proposedSize.Width - proposedSize.Width Mod 25
    proposedSize.Width = Extensions.[If](proposedSize.Width < 75, 75, proposedSize.Width)
    proposedSize.Height = Extensions.[If](proposedSize.Height < 25, 25, proposedSize.Height)
    Return proposedSize
  End Function
End Class
