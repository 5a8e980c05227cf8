''' <summary>
''' Settings of the OpenScape parser, stored as XML with the equipment.
''' </summary>
<Serializable()>
Public Class OpenScapeConfiguration
    Property CSVDelimiter As Char = ","c
    ''' <summary>
    ''' Adds the offset written after the record time.
    ''' </summary>
    Property RespectTimeZone As Boolean
End Class
