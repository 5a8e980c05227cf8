Imports System.Runtime.CompilerServices

''' <summary>
''' Reads a named column of a DataRow as a typed value. A NULL value, or a column the table
''' does not have, gives the default value.
''' </summary>
Public Module DataRowExtensions

    ''' <summary>
    ''' Unlike the data reader module, a column the table lacks is not an error. It reads like NULL,
    ''' so every getter here falls back to its defaultValue.
    ''' </summary>
    Private Function GetValue(row As DataRow, name As String) As Object
        If Not row.Table.Columns.Contains(name) Then Return Nothing
        Dim value = row(name)
        If TypeOf value Is DBNull Then Return Nothing
        Return value
    End Function

    <Extension()>
    Public Function GetString(row As DataRow, name As String, Optional defaultValue As String = "") As String
        Dim value = GetValue(row, name)
        If value Is Nothing Then Return defaultValue
        ' Formats with the invariant culture, so 1.5 becomes "1.5" under any thread culture.
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Extension()>
    Public Function GetInt32(row As DataRow, name As String, Optional defaultValue As Integer = 0) As Integer
        Dim value = GetValue(row, name)
        If value Is Nothing Then Return defaultValue
        Return Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Extension()>
    Public Function GetDecimal(row As DataRow, name As String, Optional defaultValue As Decimal = 0D) As Decimal
        Dim value = GetValue(row, name)
        If value Is Nothing Then Return defaultValue
        ' Text such as "1.5" is parsed with the invariant culture, so it reads as one and a half
        ' even where the comma is the decimal separator.
        Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Extension()>
    Public Function GetDouble(row As DataRow, name As String, Optional defaultValue As Double = 0.0) As Double
        Dim value = GetValue(row, name)
        If value Is Nothing Then Return defaultValue
        Return Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Extension()>
    Public Function GetNullableDate(row As DataRow, name As String) As Date?
        Dim value = GetValue(row, name)
        If value Is Nothing Then Return Nothing
        ' There is no default value here: a NULL value and a missing column both give Nothing.
        Return Convert.ToDateTime(value, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
