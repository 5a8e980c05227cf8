''' <summary>
''' Covers the primary screen with a borderless black window. It applies the bitmap passed to the
''' constructor as its background only once the form is first shown.
''' </summary>
Friend Class BackgroundForm
Inherits System.Windows.Forms.Form

	Private background As Bitmap

	Public Sub New(ByVal background As Bitmap)
		MyBase.BackColor = Color.Black
		MyBase.FormBorderStyle = FormBorderStyle.None
		MyBase.Location = Point.Empty
		MyBase.Size = Screen.PrimaryScreen.Bounds.Size
		MyBase.StartPosition = FormStartPosition.Manual
		MyBase.Visible = True
		Me.background = background
	End Sub

	Protected Overrides Sub OnShown(ByVal e As EventArgs)
		Me.BackgroundImage = background
		MyBase.DoubleBuffered = True
		MyBase.OnShown(e)
	End Sub
End Class
