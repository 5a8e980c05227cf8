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
    ''' <summary>
    ''' Pattern a value of this field is checked against on the devices page.
    ''' </summary>
    Public Property FieldMask As String = String.Empty
    ''' <summary>
    ''' A disabled field stays in the layout without a position; layouts that don't say are enabled.
    ''' </summary>
    Public Property IsEnabled As Boolean = True
    Public Property IsOptional As Boolean
    Public Property IsTrimSpaces As Boolean = True

    ''' <summary>
    ''' The position just past the field's last character (StartPos + Length).
    ''' </summary>
    Public Function EndPos() As Integer
        Return StartPos + Length
    End Function
End Class
End Namespace
