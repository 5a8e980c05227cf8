Imports System.IO
Imports BrightIdeasSoftware
Imports QuataRo.Shared.TableControl

''' <summary>
''' OLVColumn reads the Name and Size properties through the AspectName set on each column.
''' </summary>
Public Class Row
    Public Property Name As String
    Public Property Size As Integer
End Class

Public Class ListViewStateTests

    Private Shared Function NewList() As ObjectListView
        ' Each list gets a unique name. The test without saved state relies on nothing saved
        ' earlier being found for its list.
        Dim lv As New ObjectListView With {.Name = "olvTest" & Guid.NewGuid().ToString("N"), .View = View.Details}
        Dim c1 As New OLVColumn With {.AspectName = "Name", .Text = "Name", .Width = 100}
        Dim c2 As New OLVColumn With {.AspectName = "Size", .Text = "Size & weight", .Width = 200}
        lv.AllColumns.AddRange({c1, c2})
        ' Each column goes into AllColumns, the full set of the ObjectListView, and into Columns,
        ' the set that is shown.
        lv.Columns.AddRange({c1, c2})
        ' The "<" in a cell and the "&" in a header check that the export escapes them: the file
        ' loads as XML and gives the original text back.
        lv.SetObjects({New Row With {.Name = "a<b", .Size = 1}, New Row With {.Name = "c", .Size = 2}})
        Return lv
    End Function

    <Fact>
    Public Sub SaveOrder_ThenRestoreOrder_BringsBackTheLayoutAndTheExtraSettings()
        Using lv = NewList()
            ' Saves widths of 100 and 200 together with "grouped" as extra data. The widths are
            ' then changed to 40 and 50, so the restore has to bring them back.
            ListViewState.SaveOrder(lv, "grouped")
            lv.GetColumn(0).Width = 40
            lv.GetColumn(1).Width = 50

            Dim additional As String = Nothing
            ListViewState.RestoreOrder(lv, additional)

            Assert.Equal(100, lv.GetColumn(0).Width)
            Assert.Equal(200, lv.GetColumn(1).Width)
            Assert.Equal("grouped", additional)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreOrder_WithoutSavedState_LeavesTheList()
        Using lv = NewList()
            Dim additional As String = "kept"
            ' Without saved state, the widths stay as they are and the ByRef argument keeps
            ' "kept".
            ListViewState.RestoreOrder(lv, additional)
            Assert.Equal(100, lv.GetColumn(0).Width)
            Assert.Equal("kept", additional)
        End Using
    End Sub

    <Fact>
    Public Sub ExportToCsv_WritesHeadersAndEscapedCells()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Using lv = NewList()
                ' The export writes XML that XDocument can load. It has a TabName element, Header
                ' elements and Row elements made of Cell elements.
                ListViewState.ExportToCsv(lv, path, "sheet")
            End Using
            Dim doc = XDocument.Load(path)
            Assert.Equal("sheet", doc.Root.Element("TabName").Value)
            Assert.Equal({"Name", "Size & weight"}, doc.Root.Descendants("Header").Select(Function(h) h.Value).ToArray())
            ' The first Row is skipped because it is not a data row. Cell values are trimmed
            ' before they are compared.
            Dim rows = doc.Root.Elements("Row").Skip(1).Select(Function(r) r.Elements("Cell").Select(Function(c) c.Value.Trim()).ToArray()).ToArray()
            Assert.Equal({"a<b", "1"}, rows(0))
            Assert.Equal({"c", "2"}, rows(1))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ExportToCsv_ReorderedColumns_KeepEachCellUnderItsHeader()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Using lv = NewList()
                ' Moving Size to display position 0 checks that headers and cells follow the
                ' display order, not the order the columns were created in.
                lv.GetColumn(1).DisplayIndex = 0
                ListViewState.ExportToCsv(lv, path, "sheet")
            End Using
            Dim doc = XDocument.Load(path)
            Assert.Equal({"Size & weight", "Name"}, doc.Root.Descendants("Header").Select(Function(h) h.Value).ToArray())
            Assert.Equal({"1", "a<b"}, doc.Root.Elements("Row").ElementAt(1).Elements("Cell").Select(Function(c) c.Value.Trim()).ToArray())
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
