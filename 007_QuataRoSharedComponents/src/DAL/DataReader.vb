Imports System.Runtime.CompilerServices

Namespace DAL

    ''' <summary>
    ''' Reads a named column of the current row of a data reader as a typed value. A NULL column
    ''' gives the type's default (an empty string for strings) or Nothing for the nullable forms.
    ''' The column must exist; a missing column throws as the reader does. Each can also be called
    ''' on the reader as an extension method.
    ''' </summary>
    Public Module DataReader

        ''' <summary>
        ''' Reads the column by name through the record's indexer, so a name the reader lacks throws
        ''' there. Both Nothing and DBNull come back as Nothing, so each typed reader below needs
        ''' only one test for NULL.
        ''' </summary>
        Private Function GetValue(rs As IDataRecord, name As String) As Object
            Dim value = rs(name)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Return value
        End Function

        <Extension()>
        Public Function GetStringValue(rs As IDataRecord, name As String) As String
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return String.Empty
            ' Formats with the invariant culture, so a decimal 1.5 reads as "1.5" whatever the
            ' thread culture; a NULL column has already returned String.Empty above.
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        <Extension()>
        Public Function GetString(rs As IDataRecord, name As String) As String
            ' Gives the same result as GetStringValue, including String.Empty for NULL.
            Return GetStringValue(rs, name)
        End Function

        <Extension()>
        Public Function GetInt32Value(rs As IDataRecord, name As String) As Integer
            ' A NULL column gives 0 through GetValueOrDefault on the nullable reader.
            Return GetNullableInt32(rs, name).GetValueOrDefault()
        End Function

        <Extension()>
        Public Function GetInt32(rs As IDataRecord, name As String) As Integer
            Return GetInt32Value(rs, name)
        End Function

        <Extension()>
        Public Function GetNullableInt32(rs As IDataRecord, name As String) As Integer?
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return Nothing
            ' Convert.ToInt32 rounds fractions to the nearest even number (2.5 gives 2, 3.5 gives
            ' 4). It throws OverflowException outside the Integer range, for example for a bigint
            ' of 3000000000, and parses text with the current culture.
            Return Convert.ToInt32(value)
        End Function

        <Extension()>
        Public Function GetInt64Value(rs As IDataRecord, name As String) As Long
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return 0L
            ' There is no nullable Int64 reader, so NULL is mapped to 0L directly above.
            Return Convert.ToInt64(value)
        End Function

        <Extension()>
        Public Function GetInt64(rs As IDataRecord, name As String) As Long
            Return GetInt64Value(rs, name)
        End Function

        <Extension()>
        Public Function GetDecimalValue(rs As IDataRecord, name As String) As Decimal
            ' NULL gives 0D by way of GetNullableDecimal.
            Return GetNullableDecimal(rs, name).GetValueOrDefault()
        End Function

        <Extension()>
        Public Function GetDecimal(rs As IDataRecord, name As String) As Decimal
            Return GetDecimalValue(rs, name)
        End Function

        <Extension()>
        Public Function GetNullableDecimal(rs As IDataRecord, name As String) As Decimal?
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return Nothing
            Return Convert.ToDecimal(value)
        End Function

        <Extension()>
        Public Function GetDoubleValue(rs As IDataRecord, name As String) As Double
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return 0.0
            Return Convert.ToDouble(value)
        End Function

        <Extension()>
        Public Function GetBooleanValue(rs As IDataRecord, name As String) As Boolean
            Return GetNullableBoolean(rs, name).GetValueOrDefault()
        End Function

        <Extension()>
        Public Function GetNullableBoolean(rs As IDataRecord, name As String) As Boolean?
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return Nothing
            ' Convert.ToBoolean treats any non-zero number as True and accepts only the texts
            ' "True" and "False" in any case, so a text "1" throws FormatException.
            Return Convert.ToBoolean(value)
        End Function

        <Extension()>
        Public Function GetDate(rs As IDataRecord, name As String) As Date
            Return GetNullableDate(rs, name).GetValueOrDefault()
        End Function

        <Extension()>
        Public Function GetNullableDate(rs As IDataRecord, name As String) As Date?
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return Nothing
            ' Text columns are parsed with the current culture. A NULL column gives Nothing here
            ' and Date.MinValue through GetDate.
            Return Convert.ToDateTime(value)
        End Function

        <Extension()>
        Public Function GetGuid(rs As IDataRecord, name As String) As Guid
            Dim value = GetValue(rs, name)
            If value Is Nothing Then Return Guid.Empty
            ' A value already typed as Guid is returned as is. Anything else is parsed from its
            ' text, which throws FormatException when the text is not a Guid.
            If TypeOf value Is Guid Then Return DirectCast(value, Guid)
            Return New Guid(value.ToString())
        End Function

    End Module

End Namespace
