#If _VARIANT <> "galberen" Then
<System.Reflection.Obfuscation (Exclude:=True)>
Public Class FieldMatch
    Public Enum enumDestinationTable
        None
        Abonents
        DNs
        TNs
        Destinations
    End Enum

    Public Property SourceField As String
    Public Property Synonym As String = String.Empty
    Public Property DestinationField As String
    Public Property DestinationDescription As String
    ''' <summary>
    ''' When not set, rows target Abonents and Synonym is an empty string.
    ''' </summary>
    Public Property DestinationTable As enumDestinationTable = enumDestinationTable.Abonents

    ''' <summary>
    ''' Gives text such as "Phone to Code", useful in lists and debugging.
    ''' </summary>
    Public Overrides Function ToString () As String
        Return SourceField & " to " & DestinationField
    End Function
End Class
#End If
