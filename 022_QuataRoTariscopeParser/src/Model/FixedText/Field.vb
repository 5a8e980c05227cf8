Namespace Model.FixedText
''' <summary>
''' One column of a fixed-width text record layout: where it starts (0-based), how long it is,
''' and how its text is read (DataType and ParseFormat, e.g. "ddMMyy" for a date).
''' </summary>
<Serializable>
Public Class Field
    Public Property Name As String
    Public Property Description As String = String.Empty
    Public Property StartPos As Integer
    Public Property Length As Integer
    Public Property DataType As TypeCode = TypeCode.String
    Public Property ParseFormat As String = String.Empty
End Class
End Namespace
