Imports System.IO
Imports OfficeOpenXml
Imports QuataRo.Tariscope.Syncronization

''' <summary>
''' The file side of the subscriber import: the table that the import manager hands to
''' SubscribersImportEngine.Start is read with modImportHelpers, and each row is turned into the
''' engine's field dictionary by ConvertRow with the user's field matches.
''' </summary>
Public Class SubscriberImportFileTests

    ''' <summary>
    ''' The "Tab No" heading contains a space, so column names with spaces are read too.
    ''' </summary>
    Private Shared ReadOnly Header As String() = {"Surname", "Phones", "Dept", "Tab No"}
    ''' <summary>
    ''' "101, 105-107" holds both a comma and a range and must come back unchanged; O'Neil has an
    ''' apostrophe and an empty Dept.
    ''' </summary>
    Private Shared ReadOnly Rows As String()() = {
        New String() {"Smith", "101, 105-107", "Sales", "A-17"},
        New String() {"O'Neil", "200", "", "B-02"}}

    Private Shared Function Matches() As Dictionary(Of String, FieldMatch)
        Return New Dictionary(Of String, FieldMatch) From {
            {SubscribersImportEngine.SrcFieldLastName, New FieldMatch With {.SourceField = "Surname"}},
            {SubscribersImportEngine.SrcFieldNumber, New FieldMatch With {.SourceField = "Phones"}},
            {SubscribersImportEngine.SrcFieldDepartment, New FieldMatch With {.SourceField = "Dept"}},
            {SubscribersImportEngine.SrcFieldAuxID, New FieldMatch With {.SourceField = "Tab No"}},
            {SubscribersImportEngine.SrcFieldPassword, New FieldMatch With {.SourceField = ""}},
            {"City", New FieldMatch With {.SourceField = "Town"}}}
    End Function

    Private Shared Sub AssertRecords(table As DataTable)
        ' The row count is checked first so that the loop below cannot index past the table.
        Assert.Equal(Rows.Length, table.Rows.Count)
        For i = 0 To Rows.Length - 1
            ' ConvertRow maps the engine field keys to the file's columns through the matches,
            ' copying values as text without splitting phone lists.
            Dim record = modImportHelpers.ConvertRow(table.Rows(i), Matches())
            Assert.Equal(Rows(i)(0), record(SubscribersImportEngine.SrcFieldLastName))
            Assert.Equal(Rows(i)(1), record(SubscribersImportEngine.SrcFieldNumber))
            Assert.Equal(Rows(i)(2), record(SubscribersImportEngine.SrcFieldDepartment))
            Assert.Equal(Rows(i)(3), record(SubscribersImportEngine.SrcFieldAuxID))
            ' An unmatched field and a column the file lacks both read as empty.
            Assert.Equal("", record(SubscribersImportEngine.SrcFieldPassword))
            Assert.Equal("", record("City"))
        Next
    End Sub

    <Fact>
    Public Sub XlsxSheetIsListedAndItsRowsMatchTheFields()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            Using package As New ExcelPackage(New FileInfo(file))
                Dim ws = package.Workbook.Worksheets.Add("Subscribers")
                For c = 0 To Header.Length - 1
                    ws.Cells(1, c + 1).Value = Header(c)
                Next
                For r = 0 To Rows.Length - 1
                    For c = 0 To Header.Length - 1
                        ws.Cells(r + 2, c + 1).Value = Rows(r)(c)
                    Next
                Next
                package.Save()
            End Using

            ' Only the one worksheet is listed, by its name.
            Assert.Equal({"Subscribers"}, modImportHelpers.GetTables(modImportHelpers.ImportFileType.Excel2007, file))
            ' GetColumns puts an empty entry before the headings.
            Assert.Equal({"", "Surname", "Phones", "Dept", "Tab No"}, modImportHelpers.GetColumns(modImportHelpers.ImportFileType.Excel2007, file, "Subscribers"))
            ' A limit of 0 reads every data row; the heading row is never returned as data.
            AssertRecords(modImportHelpers.GetDataTable(modImportHelpers.ImportFileType.Excel2007, file, "Subscribers", 0))
            ' A preview limit of one row reads only the first data row.
            Assert.Equal(1, modImportHelpers.GetDataTable(modImportHelpers.ImportFileType.Excel2007, file, "Subscribers", 1).Rows.Count)
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub XlsxColumnsFollowTheirHeadings_AndAnEmptySheetGivesAnEmptyTable()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            Using package As New ExcelPackage(New FileInfo(file))
                Dim ws = package.Workbook.Worksheets.Add("Subscribers")
                ' Two columns are headed "Surname"; the value under that name must be Smith from
                ' the first one, and Phones must still find its own column.
                ws.Cells("A1:C2").Value = New Object(,) {{"Surname", "Surname", "Phones"}, {"Smith", "Jones", "101"}}
                package.Workbook.Worksheets.Add("Empty")
                package.Save()
            End Using

            Dim row = modImportHelpers.GetDataTable(modImportHelpers.ImportFileType.Excel2007, file, "Subscribers", 0).Rows(0)
            Assert.Equal("Smith", CStr(row("Surname")))
            Assert.Equal("101", CStr(row("Phones")))
            ' A sheet with no cells still gives the leading empty entry and nothing else.
            Assert.Equal({""}, modImportHelpers.GetColumns(modImportHelpers.ImportFileType.Excel2007, file, "Empty"))
            Assert.Equal(0, modImportHelpers.GetDataTable(modImportHelpers.ImportFileType.Excel2007, file, "Empty", 0).Rows.Count)
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub NumberListKeepsFullPhoneNumbers()
        ' The long number is kept whole, and the range 101-102 is expanded into each of its
        ' numbers.
        Assert.Equal({"380441234567", "101", "102"}, New SubscribersImportEngine("").ParseDnList("380441234567, 101-102"))
    End Sub

    ''' <summary>
    ''' CSV files are read through the OLE DB text driver, which exists on Windows only; elsewhere
    ''' the read fails with PlatformNotSupportedException.
    ''' </summary>
    <Fact>
    Public Sub CsvFileRowsMatchTheFields()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, "subscribers.csv")
        Try
            Dim lines As New List(Of String) From {String.Join(",", Header)}
            ' Values containing a comma are quoted, so "101, 105-107" stays one field in the CSV.
            lines.AddRange(Rows.Select(Function(r) String.Join(",", r.Select(Function(v) If(v.Contains(","), """" & v & """", v)))))
            IO.File.WriteAllLines(file, lines)

            If OperatingSystem.IsWindows() Then
                AssertRecords(modImportHelpers.GetDataTable(modImportHelpers.ImportFileType.CSVText, file, "subscribers.csv", 0))
            Else
                ' Off Windows, the test passes only if the read throws
                ' PlatformNotSupportedException.
                Assert.Throws(Of PlatformNotSupportedException)(Function() modImportHelpers.GetDataTable(modImportHelpers.ImportFileType.CSVText, file, "subscribers.csv", 0))
            End If
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
