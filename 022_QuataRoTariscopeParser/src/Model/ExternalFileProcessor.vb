Imports System.Data
Imports QuataRo.Tariscope.Parser.Model.FixedText

Namespace Model

''' <summary>
''' Splits text records by a FileFormat layout into DataRows whose columns are the layout's field
''' names (DataFormatType Custom: fixed-width fields). Init must run after CustomFormat is set.
''' </summary>
Friend Class ExternalFileProcessor

    Public Property CustomFormat As FileFormat
    Public Property DataFormatType As enumDataFormat = enumDataFormat.Custom

    Private _table As DataTable

    ''' <summary>
    ''' Builds the output table, one string column per distinct field name with a length.
    ''' </summary>
    Public Sub Init()
        _table = New DataTable("Record")
        For Each f As Field In CustomFormat.Fields
            If Not String.IsNullOrEmpty(f.Name) AndAlso f.Length > 0 AndAlso Not _table.Columns.Contains(f.Name) Then
                _table.Columns.Add(f.Name, GetType(String))
            End If
        Next
    End Sub

    Public Function IsFieldInOutput(fieldName As String) As Boolean
        Return _table IsNot Nothing AndAlso _table.Columns.Contains(fieldName)
    End Function

    ''' <summary>
    ''' Returns Nothing when the row is empty or ends before the first field does. A field cut
    ''' short by the row end keeps the part that is there; values are trimmed.
    ''' </summary>
    Public Function ParseRow(row As String) As DataRow
        If String.IsNullOrEmpty(row) OrElse _table Is Nothing OrElse _table.Columns.Count = 0 Then Return Nothing
        If row.Length <= CustomFormat.Fields.Where(Function(f) f.Length > 0).Min(Function(f) f.StartPos) Then Return Nothing

        Dim result As DataRow = _table.NewRow()
        For Each f As Field In CustomFormat.Fields
            If f.Length <= 0 OrElse Not _table.Columns.Contains(f.Name) Then Continue For
            If f.StartPos < row.Length Then
                result(f.Name) = row.Substring(f.StartPos, Math.Min(f.Length, row.Length - f.StartPos)).Trim()
            Else
                result(f.Name) = String.Empty
            End If
        Next
        Return result
    End Function

End Class

End Namespace
