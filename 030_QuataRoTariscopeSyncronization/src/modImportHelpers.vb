' Reads tabular data from several import sources (Excel, Access, CSV, text, dBase and the
' Tariscope 2.8 database) as table names, column names and DataTables. Excel 2007 workbooks are
' read directly with EPPlus; every other type goes through an OLE DB connection that OpenDataFile
' builds from the file type. Callers first list tables, then the columns of a chosen table, then
' load rows with GetDataTable. ConvertRow then maps each row's source fields to target keys,
' turning a blank or missing field into an empty string.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports OfficeOpenXml
Imports QuataRo.Tariscope.DatabaseModel
Imports DatabaseModel

Public Module modImportHelpers

    <TypeConverter(GetType(EnumDescriptionTypeConverter))>
    Public Enum ImportFileType
        <Description("None")> None = -1
        <Description("Microsoft Excel 2003 (xls)")> Excel = 0
        <Description("Microsoft Excel 2007 (xlsx)")> Excel2007 = 1
        <Description("Microsoft Access (mdb)")> Access = 2
        <Description("Microsoft Access 2007 (accdb)")> Access2007 = 3
        <Description("Comma separated (csv)")> CSVText = 4
        <Description("Text (txt)")> TabText = 5
        <Description("dBase III (dbf)")> DBF = 6
        <Description("Tariscope 2.8 (mdb)")> Tariscope28 = 7
    End Enum

    ''' <summary>
    ''' Excel 2007 sheet names come from the workbook itself; other types read the provider's table
    ''' schema, and the connection is closed when the Using block ends.
    ''' </summary>
    Public Function GetTables(FileType As ImportFileType, Filename As String) As List(Of String)
        Dim result As List(Of String)

        If (FileType = ImportFileType.Excel2007) Then
            Dim File As New FileInfo(Filename)
            Using package As New ExcelPackage(File)

                result = package.Workbook.Worksheets.Select(Function(x) x.Name).ToList()
            End Using

        Else
            Using cn As OleDbConnection = OpenDataFile(Filename, FileType)
                result = ListTables(cn, FileType)
            End Using
        End If

        Return result
    End Function

    Public Function GetColumns(FileType As ImportFileType, DataSource As String, TableName As String) As List(Of String)
        ' The list always starts with an empty string ahead of the real column names, so a caller
        ' choosing from it has a blank first entry.
        Dim result As New List(Of String) From {String.Empty}

        If (FileType = ImportFileType.Excel2007) Then
            Using package As New ExcelPackage(New FileInfo(DataSource))

                Dim ws As ExcelWorksheet = package.Workbook.Worksheets(TableName)
                ' Column names are the sheet's first-row headings as ExcelWorksheetColumns derives
                ' them, so they match the columns ExcelWorksheetToDataTable creates.
                result.AddRange(ExcelWorksheetColumns(ws).Keys.ToList)
            End Using
        Else
            Using cn As OleDbConnection = OpenDataFile(DataSource, FileType)
                result.AddRange(ListColumns(cn, TableName))
            End Using
        End If

        Return result
    End Function

    Public Function GetDataTable(FileType As ImportFileType, DataSource As String, TableName As String,
                                 MaxRecords As Integer) As DataTable
        Dim ds As New DataSet()

        If (FileType = ImportFileType.Excel2007) Then

            Using package As New ExcelPackage(New FileInfo(DataSource))

                Dim ws As ExcelWorksheet = package.Workbook.Worksheets(TableName)
                ds.Tables.Add(ExcelWorksheetToDataTable(ws, MaxRecords))
            End Using

        Else
            ' MaxRecords of zero or less reads every row; otherwise TOP limits the count. The name
            ' is bracket-quoted with any ']' doubled, so "a]b" becomes [a]]b] and cannot close the
            ' bracket early.
            Dim sqlCommand As String = $"SELECT {If(MaxRecords > 0, "TOP " & MaxRecords, String.Empty)} * FROM [{If(TableName, String.Empty).Replace("]", "]]")}]"

            Using cn As OleDbConnection = OpenDataFile(DataSource, FileType)

                Dim da As New OleDbDataAdapter(sqlCommand, cn)
                da.Fill(ds)
            End Using
        End If

        ' The adapter fills its rows into the DataSet's first table, which is the one returned.
        Return ds.Tables(0)
    End Function

    Public Function GetExtension(FileFormatType As ImportFileType) As String
        ' Returns a file-dialog pattern for the type; None and any unlisted value fall back to
        ' "*.*", and Tariscope28 matches only the exact file name.
        Dim result = "*.*"

        Select Case FileFormatType
            Case ImportFileType.Access
                result = "*.mdb"
            Case ImportFileType.Access2007
                result = "*.mdb; *.accdb"
            Case ImportFileType.CSVText
                result = "*.csv;*.txt"
            Case ImportFileType.DBF
                result = "*.dbf"
            Case ImportFileType.Excel
                result = "*.xls"
            Case ImportFileType.Excel2007
                result = "*.xlsx"
            Case ImportFileType.TabText
                result = "*.txt;*.dat"
            Case ImportFileType.Tariscope28
                result = "people.mdb"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Returns an already opened connection that the caller must dispose. The {0} placeholder in
    ''' each string receives the file or folder path.
    ''' </summary>
    Private Function OpenDataFile(ByVal FileName As String, ByVal FileType As ImportFileType) As OleDbConnection
        Dim ConnectionString As String

        Select Case FileType
            Case ImportFileType.Excel
                ConnectionString =
                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=YES;IMEX=1;MAXSCANROWS=5000;READONLY=TRUE"""
            Case ImportFileType.Excel2007
                ConnectionString =
                    "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties=""Excel 12.0;HDR=YES;IMEX=1;MAXSCANROWS=5000;READONLY=TRUE"""
            Case ImportFileType.Access
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}"
            Case ImportFileType.Access2007
                ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Persist Security Info=False"
            Case ImportFileType.CSVText
                ConnectionString =
                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""text;HDR=YES;FMT=Delimited;IMEX=1;MAXSCANROWS=5000;READONLY=TRUE"""
                ' The text provider treats a folder as the database and each file in it as a
                ' table, so the data source is the file's directory.
                FileName = Path.GetDirectoryName(FileName)
            Case ImportFileType.DBF
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=dBASE IV;User ID=Admin;Password=;"
                FileName = Path.GetDirectoryName(FileName)
            Case ImportFileType.Tariscope28
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Mode=Read;Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD"
            Case Else
                ' None gets an empty connection string, so Open fails instead of returning a
                ' usable connection.
                ConnectionString = String.Empty
        End Select

        Dim cn As New OleDbConnection(String.Format(ConnectionString, FileName))

        cn.Open()

        Return cn
    End Function

    Private Function ListTables(ByVal cn As OleDbConnection, ByVal FileType As ImportFileType) As List(Of String)
        Dim result As New List(Of String)

        ' The restrictions are catalog, schema, table name and table type; only type "TABLE" is
        ' filtered, which leaves out views and system tables.
        Dim schema As DataTable = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,
                                                         New Object() {Nothing, Nothing, Nothing, "TABLE"})

        For Each row As DataRow In schema.Rows
            Dim TableName As String = row("TABLE_NAME").ToString()

            result.Add(TableName)
        Next

        Return result
    End Function

    Private Function ListColumns(ByVal cn As OleDbConnection, ByVal Tablename As String) As List(Of String)
        Dim result As New List(Of String)

        ' Restricting the third element to the table name limits the schema rows to that table's
        ' columns.
        Dim schema As DataTable = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Tablename, Nothing})


        For Each row As DataRow In schema.Rows
            result.Add(row("COLUMN_NAME").ToString)
        Next

        Return result
    End Function

    Public Function ConvertRow(row As DataRow, ProcessingFields As Dictionary(Of String, FieldMatch)) _
        As Dictionary(Of String, String)

        Dim result As New Dictionary(Of String, String)

        ' The result has one entry per key of ProcessingFields, valued from the mapped source
        ' column of this row.
        For Each match As KeyValuePair(Of String, FieldMatch) In ProcessingFields

            result.Add(match.Key, TryGetFieldValueString(match.Value.SourceField, row))
        Next

        Return result
    End Function

    ' DateFormat, when set, gives the layout of date text in the file; a cell that is already a
    ' date is taken as it is.
    Public Function TryParseDate(Value As Object, DateFormat As String, <Runtime.InteropServices.Out> ByRef Result As Date) As Boolean
        If TypeOf Value Is Date Then
            Result = CDate(Value)
            Return True
        End If
        ' Without a format, text is parsed under the current culture; with one, it is trimmed and
        ' must match that format exactly under the invariant culture.
        If String.IsNullOrWhiteSpace(DateFormat) Then Return Date.TryParse(Value.ToString(), Result)
        Return Date.TryParseExact(Value.ToString().Trim(), DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, Result)
    End Function

    Private Function TryGetFieldValueString(FieldName As String, row As DataRow) As String
        Dim result As String

        Try
            ' An empty field name gives an empty string without touching the row; a name the row
            ' lacks throws and is caught below, also giving an empty string.
            result = If(Not String.IsNullOrEmpty(FieldName), row(FieldName).ToString, String.Empty)
        Catch ex As Exception
            result = String.Empty
        End Try

        Return result
    End Function

    Private Function ExcelWorksheetColumns(ws As ExcelWorksheet) As Dictionary(Of String, Integer)
        Dim result As New Dictionary(Of String, Integer)

        ' A missing sheet or one with no used range yields no columns.
        If ws Is Nothing OrElse ws.Dimension Is Nothing Then Return result

        ' Add the headings to the collection, ignoring blank or existing headings.
        Dim MaxCols As Integer = ws.Dimension.End.Column
        For col = 1 To MaxCols
            Dim sKey As String = ws.Cells(1, col).Text.Trim
            ' Blank headings are named after their position, and a repeated heading keeps only its
            ' first column: headings "Name", "", "Name" give Name→1 and C2→2, and column 3 is
            ' dropped.
            If sKey = String.Empty Then sKey = "C" & col
            If Not result.ContainsKey(sKey) Then
                result.Add(sKey, col)
            End If
        Next col

        Return result
    End Function


    Private Function ExcelWorksheetToDataTable(ws As ExcelWorksheet, Optional MaxRows As Integer = 0) As DataTable
        Dim result As New DataTable

        Dim columns As Dictionary(Of String, Integer) = ExcelWorksheetColumns(ws)

        For Each col In columns
            ' Every DataTable column is added as a string column, since values are later filled
            ' from cell text.
            If col.Value > 0 Then result.Columns.Add(col.Key)
        Next


        If ws Is Nothing OrElse ws.Dimension Is Nothing Then Return result

        ' Row 1 holds the headings, so data starts at row 2.
        For rowNumber = 2 To ws.Dimension.End.Row
            Dim row As DataRow = result.NewRow

            ' Each table column takes its value from the sheet column its heading came from.
            For Each col In columns
                ' Text is the cell's displayed text, so numbers and dates arrive formatted as they
                ' appear in the sheet.
                row(col.Key) = ws.Cells(rowNumber, col.Value).Text
            Next

            result.Rows.Add(row)

            ' The check runs after the row is added: with MaxRows 3, sheet rows 2, 3 and 4 are
            ' added and the loop stops, giving exactly three data rows.
            If (MaxRows > 0) And (rowNumber > MaxRows) Then Exit For
        Next

        Return result
    End Function

    Friend Function CDecTolerant(itm As String) As Decimal
        Dim ndsp As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' Text that fails the IsNumeric check has every '.' replaced by the current culture's
        ' decimal separator before conversion, so under a comma culture "12.5" becomes "12,5".
        If itm.IsNumeric Then
            Return CDec(itm)
        Else
            Return CDec(itm.ToString.Replace(".", ndsp))
        End If
    End Function

End Module
