''' <summary>
''' Find dialog form. Its controls are public so a finder class can drive it.
''' </summary>
Public Class frmFind

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub ShowDialogTextBox(ByVal textbox As TextBox)

    End Sub

End Class
