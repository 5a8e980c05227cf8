''' <summary>
''' Checks of text values.
''' </summary>
Public NotInheritable Class Validators

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True for a dotted IPv4 address of four parts, each 0 to 255.
    ''' </summary>
    Public Shared Function IsIP(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False
        Dim parts = value.Split("."c)
        If parts.Length <> 4 Then Return False
        For Each p In parts
            Dim n As Integer
            If p.Length = 0 OrElse p.Length > 3 OrElse Not p.All(AddressOf Char.IsDigit) OrElse Not Integer.TryParse(p, n) OrElse n > 255 Then Return False
        Next
        Return True
    End Function

End Class
