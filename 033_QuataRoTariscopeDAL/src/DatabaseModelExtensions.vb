' Checks whether an object's text form parses as a plain number or as a date; a Nothing argument
' throws because ToString is called on it.
Imports System.Globalization

Public Module DatabaseModelExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Function IsNumeric(obj As Object) As Boolean
        Dim dummy As Single
        ' NumberStyles.None allows only digits, so "42" is True, but "-1", "1.5" and " 7" are
        ' False.
        Return Single.TryParse(
            obj.ToString(),
            NumberStyles.None,
            CultureInfo.CurrentCulture,
            dummy)
    End Function

    Public Function IsDate(obj As Object) As Boolean
        Dim dummy As Date
        Return Date.TryParse(obj.ToString(), Nothing, DateTimeStyles.None, dummy)
    End Function

End Module
