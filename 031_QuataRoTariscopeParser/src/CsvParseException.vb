''' <summary>
''' Exception carrying only a message, raised for CSV parsing failures.
''' </summary>
Friend Class CsvParseException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
