''' <summary>
''' Holds the lowercased column values returned by a saved call; GetItem lowercases the key and
''' returns an empty string when it is absent.
''' </summary>
<Reflection.Obfuscation(Exclude:=True)>
Public Class ReturnCall
    Public ReadOnly Fields As New Dictionary(Of String, String)

    Public Function GetKeys() As String()
        Dim keys(0 To Fields.Count - 1) As String
        Fields.Keys.CopyTo(keys, 0)
        Return keys
    End Function

    Public Function GetItem(Key As String) As String
        Try
            Return Fields.Item(Key.ToLower)
        Catch
            Return String.Empty
        End Try
    End Function

End Class
