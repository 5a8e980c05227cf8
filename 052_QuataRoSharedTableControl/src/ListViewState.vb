' Persists list layouts as XML files and exports list contents to several file formats. SaveOrder
' for an ObjectListView packs three named ColumnState entries (the control's state blob as Base64,
' the selected model's AdditionalNumber and a caller string) and writes them via ToFile.
' RestoreOrder reads the same file back through FromFile and looks the entries up by the same
' keys. LocalizeListView sets the menu labels and appends export items whose click handler picks a
' format by item name and calls one of the Export methods. LoadData fills a plain ListView from a
' SqlDataReader, and the My namespace part supplies the settings default instance.
Imports System.IO
Imports QuataRo.Shared.Extensions.StringExtension
Imports QuataRo.Shared.ListSubstitution
Imports BrightIdeasSoftware

''' <summary>
''' Instances are only containers for serialized layout data (ColumnsList plus selection and sort
''' fields); nearly all helpers are Shared and work on the control passed to them.
''' </summary>
<Serializable(), System.Runtime.InteropServices.ComVisibleAttribute(False)>
Public Class ListViewState

    ''' <summary>
    ''' TsmExportItemClick matches menu item names against these four values, while LocalizeListView
    ''' assigns the same names as literals, so both places must keep identical strings.
    ''' </summary>
    Private Const MnuExportExcelName As String = "mnuExportExcel"
    Private Const MnuExportHTML As String = "mnuExportHTML"
    Private Const MnuExportCSV As String = "mnuExportCSV"
    Private Const MnuExportPDF As String = "mnuExportPDF"
    Public SelectedItem As String = String.Empty
    ''' <summary>
    ''' Each entry pairs a name with a free-form configuration string whose format depends on which
    ''' SaveOrder produced it.
    ''' </summary>
    Private _ColumnsList As List(Of ColumnState)
    Public SortColumnName As String
    Public SortColumnOrder As SortOrder

    ''' <summary>
    ''' Win32 call that suspends painting of the given window; passing IntPtr.Zero re-enables it.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32.dll")> Public Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the current scroll box position of the bar chosen by nBar; SBS_HORZ (0) selects the
    ''' horizontal bar.
    ''' </summary>
    <Runtime.InteropServices.DllImportAttribute("user32.dll")> Private Shared Function GetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("user32.dll")> Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' LVM_SCROLL is 0x1014; its wParam is a relative horizontal scroll amount in pixels and lParam
    ''' a vertical one.
    ''' </summary>
    Private Const LVM_FIRST As Integer = &H1000
    Private Const LVM_SCROLL As Integer = (LVM_FIRST + 20)
    Private Const SBS_HORZ As Integer = &H0

    Public Shared Function GetHorizontalScroll(ByVal lv As ListView) As Integer
        Return GetScrollPos(lv.Handle, SBS_HORZ)
    End Function

    ''' <summary>
    ''' LVM_SCROLL only scrolls relatively, so the list is first pushed far left (clamped at
    ''' position 0) and then moved by pos. Example: current 300, target 120, gives -10000 to 0, then
    ''' +120 to 120.
    ''' </summary>
    Public Shared Sub SetHorizontalScroll(ByVal lv As ListView, ByVal pos As Integer)
        SendMessage(lv.Handle, LVM_SCROLL, New IntPtr(-10000), IntPtr.Zero)
        SendMessage(lv.Handle, LVM_SCROLL, New IntPtr(pos), IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' The file name is the given name plus ".xml" inside the settings folder, e.g. name lvOrders
    ''' gives ...\export\lvOrders.xml; lists sharing a name share one file.
    ''' </summary>
    Public Sub ToFile(ByVal Name As String)
        Dim AppPath As String = Path.Combine(ListSettingsPath(), Name & ".xml")
        Serializer.ToXmlFile(Of ListViewState)(Me, AppPath)
    End Sub

    ''' <summary>
    ''' Uses the same path rule as ToFile, so a list restores from the file its own name produced.
    ''' </summary>
    Public Shared Function FromFile(ByVal Name As String) As ListViewState
        Dim AppPath As String = Path.Combine(ListSettingsPath(), Name & ".xml")
        Return Serializer.FromXmlFile(Of ListViewState)(New ListViewState(), AppPath)
    End Function

    ''' <summary>
    ''' A negative index (as returned by GetSelectedIndex for no selection) is ignored, and an
    ''' out-of-range index is swallowed. Other selected items are not cleared.
    ''' </summary>
    Public Shared Sub SetSelectedIndex(ByVal lv As ListView, ByVal Index As Integer)
        Try
            If Index >= 0 Then
                With lv.Items(Index)
                    .Selected = True
                End With
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the first selected item, or -1 when nothing is selected, the value
    ''' SetSelectedIndex ignores.
    ''' </summary>
    Public Shared Function GetSelectedIndex(ByVal lv As ListView) As Integer
        If lv.SelectedItems.Count > 0 Then
            Return lv.SelectedItems(0).Index
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' A negative index is ignored; an out-of-range index or a failing TopItem assignment is
    ''' swallowed.
    ''' </summary>
    Public Shared Sub SetTopIndex(ByVal lv As ListView, ByVal Index As Integer)
        Try
            If Index >= 0 Then
                Dim lvi As ListViewItem = lv.Items(Index)
                lv.TopItem = lvi
                lv.TopItem = lvi
                lv.TopItem = lvi
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' With no top item (e.g. an empty list) TopItem is Nothing, the access throws, and -1 is
    ''' returned.
    ''' </summary>
    Public Shared Function GetTopIndex(ByVal lv As ListView) As Integer
        Try
            Return lv.TopItem.Index
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Replaces any earlier column list with one entry per column, named by its Tag and configured
    ''' as "DisplayIndex|Width". A column shown third with width 120 gives "2|120". The file is then
    ''' written under the list's name.
    ''' </summary>
    Public Sub SaveOrder(ByVal lv As ListView)
        ColumnsList = New List(Of ColumnState)
        For Each clm As ColumnHeader In lv.Columns
            ColumnsList.Add(New ColumnState(clm.Tag, clm.DisplayIndex & "|" & clm.Width.ToString))
        Next
        ToFile(lv.Name)
    End Sub

    Public Property ColumnsList As List(Of ColumnState)
        Get
            Return _ColumnsList
        End Get
        Set(ByVal value As List(Of ColumnState))
            _ColumnsList = value
        End Set
    End Property

    ''' <summary>
    ''' RestoreOrder finds entries by these names, so renaming them leaves existing files
    ''' unreadable; the failed lookup is swallowed there.
    ''' </summary>
    Private Const ListStateKey As String = "state"
    Private Const CurrentObjectKey As String = "CurrentObject"
    Private Const AdditionalKey As String = "Additional"

    ''' <summary>
    ''' Does nothing for a Nothing list, and write errors are swallowed. The selected model's
    ''' AdditionalNumber is read late-bound, and String.Empty is used when nothing is selected.
    ''' </summary>
    Public Shared Sub SaveOrder(ByVal lv As ObjectListView, Optional ByVal AdditionalSettings As String = "")
        If lv IsNot Nothing Then
            Dim CurrentObject = TryAction(Of Object)(Function()
                                                         If lv.SelectedObject IsNot Nothing Then
                                                             Return lv.SelectedObject.AdditionalNumber
                                                         End If
                                                         Return String.Empty
                                                     End Function, String.Empty)
            ' SaveState returns bytes, so they are Base64-encoded to fit the string Configuration
            ' field.
            Dim lvs As New ListViewState With {.ColumnsList = New List(Of ColumnState) From {
                                       New ColumnState(ListStateKey, Convert.ToBase64String(lv.SaveState)),
                                       New ColumnState(CurrentObjectKey, CurrentObject),
                                       New ColumnState(AdditionalKey, AdditionalSettings)
                                   }}
            Try
                lvs.ToFile(lv.Name)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Steps run in order inside one swallowed Try. If the Additional entry is missing, the list
    ''' state is already restored, but AdditionalSettings keeps its incoming value and reselection
    ''' is skipped.
    ''' </summary>
    Public Shared Sub RestoreOrder(ByVal lv As ObjectListView, Optional ByRef AdditionalSettings As String = Nothing)

        Try
            Dim fromFile As ListViewState = ListViewState.FromFile(lv.Name)
            Dim ListState As String = fromFile.ColumnsList.First(Function(x) x.Name = ListStateKey).Configuration
            lv.RestoreState(Convert.FromBase64String(ListState))
            AdditionalSettings = fromFile.ColumnsList.First(Function(x) x.Name = AdditionalKey).Configuration
            Dim CurrentObject = fromFile.ColumnsList.FirstOrDefault(Function(x) x.Name = CurrentObjectKey).Configuration
            ' Selects and scrolls to the first model whose late-bound AdditionalNumber equals the
            ' saved value; Exit For stops after that match.
            If CurrentObject IsNot Nothing AndAlso lv.Objects IsNot Nothing Then
                For Each o In lv.Objects.Cast(Of Object).Where(Function(p) p.AdditionalNumber = CurrentObject)
                    lv.SelectedObject = o
                    lv.EnsureModelVisible(o)
                    Exit For
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Metoda naplni ListView daty z DataReaderu
    ''' </summary>
    Friend Shared Sub LoadData(ByVal lv As ListView, ByVal drData As SqlClient.SqlDataReader,
                         ByVal Substitution As Dictionary(Of String, ListSubstitution))
        ' The update block keeps the control from redrawing per row, and EndUpdate sits in Finally
        ' so drawing resumes even after an error. Each column's Tag names the reader field. Column
        ' 0 gives the item text, while the item Tag is the reader's first field by ordinal. Other
        ' columns become subitems, optionally mapped through the substitution dictionary keyed by
        ' column Tag. A missing key or value keeps the raw text. An outer error stops loading but
        ' keeps rows already added.
        lv.BeginUpdate()
        Try
            lv.Items.Clear()
            Dim lvi As ListViewItem
            While drData.Read
                lvi = New ListViewItem(drData(lv.Columns.Item(0).Tag.ToString).ToString().Trim)
                lvi.Tag = drData.Item(0)
                With lvi
                    For Each clm As ColumnHeader In lv.Columns
                        Try
                            If clm.Index > 0 Then
                                Dim value = drData(clm.Tag.ToString).ToString.Trim
                                If Substitution IsNot Nothing Then
                                    Try

                                        value = Substitution.Item(clm.Tag.ToString).Values(value)
                                    Catch

                                    End Try
                                End If
                                .SubItems.Add(value)
                            End If
                        Catch

                        End Try
                    Next
                End With
                lv.Items.Add(lvi)
            End While
        Catch ex As Exception

        Finally
            lv.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Linear search by Tag text; returns Nothing when no column matches.
    ''' </summary>
    Private Shared Function GetColumnHeader(ByVal lv As ListView, ByVal Name As String) As ColumnHeader

        For Each clm As ColumnHeader In lv.Columns
            If clm.Tag.ToString = Name Then
                Return clm
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The FilterMenuBuilder labels are set on the type, not the instance, so they apply to every
    ''' list. Export items are appended only when a context menu exists, and each call appends
    ''' another separator and four items. Each item's Tag holds the list so the click handler can
    ''' find it.
    ''' </summary>
    Public Shared Sub LocalizeListView(ByVal Lv As BrightIdeasSoftware.ObjectListView, Optional ByVal AddExport As Boolean = True)
        Lv.MenuLabelGroupBy = My.Resources.GroupByThisColumn
        Lv.MenuLabelLockGroupingOn = My.Resources.LockGroupingOnThisColumn
        Lv.MenuLabelSortAscending = My.Resources.SortInAscendingOrder
        Lv.MenuLabelSortDescending = My.Resources.SortInDescendingOrder
        Lv.MenuLabelTurnOffGroups = My.Resources.TurnOffGrouping
        Lv.MenuLabelUnlockGroupingOn = My.Resources.UnlockGroupingOnThisColumn
        Lv.MenuLabelUnsort = My.Resources.RemoveSort

        FilterMenuBuilder.APPLY_LABEL = My.Resources.AplikovatFilter
        FilterMenuBuilder.CLEAR_ALL_FILTERS_LABEL = My.Resources.VycistitVsechnyFiltry
        FilterMenuBuilder.FILTERING_LABEL = My.Resources.Filtrovani
        FilterMenuBuilder.SELECT_ALL_LABEL = My.Resources.VyberVse

        Try
            If AddExport AndAlso Lv.ContextMenuStrip IsNot Nothing Then
                Lv.ContextMenuStrip.Items.Add(New ToolStripSeparator)
                Dim ExportChildMenu As ToolStripMenuItem
                ExportChildMenu = New ToolStripMenuItem(My.Resources.ExportToExcel, Nothing, AddressOf TsmExportItemClick) With {.Name = "mnuExportExcel", .Tag = Lv}
                Lv.ContextMenuStrip.Items.Add(ExportChildMenu)
                ExportChildMenu = New ToolStripMenuItem(My.Resources.ExportToHTML, Nothing, AddressOf TsmExportItemClick) With {.Name = "mnuExportHTML", .Tag = Lv}
                Lv.ContextMenuStrip.Items.Add(ExportChildMenu)
                ExportChildMenu = New ToolStripMenuItem(My.Resources.ExportToCsv, Nothing, AddressOf TsmExportItemClick) With {.Name = "mnuExportCSV", .Tag = Lv}
                Lv.ContextMenuStrip.Items.Add(ExportChildMenu)
                ExportChildMenu = New ToolStripMenuItem(My.Resources.ExportToPdf, Nothing, AddressOf TsmExportItemClick) With {.Name = "mnuExportPDF", .Tag = Lv}
                Lv.ContextMenuStrip.Items.Add(ExportChildMenu)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The list comes from the item's Tag, but a Tag on the owning strip takes precedence.
    ''' Cancelling the dialog exports nothing. Every format is passed the sheet name "export".
    ''' </summary>
    Private Shared Sub TsmExportItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tsi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim lv As ObjectListView = tsi.Tag
        If tsi.Owner.Tag IsNot Nothing Then
            lv = tsi.Owner.Tag
        End If

        Dim sfd As SaveFileDialog
        Select Case tsi.Name
            Case MnuExportExcelName
                sfd = New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx"}
                If sfd.ShowDialog() = DialogResult.OK Then
                    ExportToExcel(lv, sfd.FileName, "export")
                End If
                Exit Select

            Case MnuExportHTML
                sfd = New SaveFileDialog With {.Filter = "HTML (*.html)|*.html"}
                If sfd.ShowDialog() = DialogResult.OK Then
                    ExportToHtml(lv, sfd.FileName, "export")
                End If
                Exit Select

            Case MnuExportCSV
                sfd = New SaveFileDialog With {.Filter = "CSV (*.csv)|*.csv"}
                If sfd.ShowDialog() = DialogResult.OK Then
                    ExportToCsv(lv, sfd.FileName, "export")
                End If
                Exit Select

            Case MnuExportPDF
                sfd = New SaveFileDialog With {.Filter = "PDF (*.pdf)|*.pdf"}
                If sfd.ShowDialog() = DialogResult.OK Then
                    ExportToPdf(lv, sfd.FileName, "export")
                End If
                Exit Select

        End Select
    End Sub

    ''' <summary>
    ''' Despite the .csv filter, the output is an XML document: a header Row with escaped column
    ''' text and width written as "N.0" (120 gives "120.0"), then one Row per item. Cells follow
    ''' display order, and SubItems(clm.Index) maps each displayed position back to its column's
    ''' subitem. Empty text becomes a CDATA space, and bold text is wrapped in CDATA. Errors are
    ''' logged, not rethrown.
    ''' </summary>
    Friend Shared Sub ExportToCsv(ByVal ListView1 As ObjectListView, ByVal Path As String, ByVal SheetName As String)
        Try
            Cursor.Current = Cursors.WaitCursor
            Using fs As FileStream = File.Create(Path)
                Using s As StreamWriter = New StreamWriter(fs, System.Text.Encoding.UTF8)
                    s.Write(("" & "<?xml version=""1.0""?>" & vbCrLf & "<ClvExport>" & vbCrLf & "<TabName>{0}</TabName>" & vbCrLf), SheetName)

                    s.Write("<Row>" & vbCrLf)
                    For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                        s.Write("<Column><Header>{0}</Header><Width>{1}</Width></Column>" & vbCrLf, System.Security.SecurityElement.Escape(clm.Text), clm.Width & ".0")
                    Next
                    s.Write("</Row>" & vbCrLf)
                    For i As Integer = 0 To ListView1.Items.Count - 1
                        Dim oItem As OLVListItem = CType(ListView1.Items(i), OLVListItem)
                        s.Write("<Row>" & vbCrLf)
                        For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                            Dim si As ListViewItem.ListViewSubItem = oItem.SubItems(clm.Index)
                            Dim buff As String = System.Security.SecurityElement.Escape(si.Text)
                            If buff = String.Empty Then
                                buff = "<![CDATA[ ]]>"
                            End If
                            If si.Font.Bold Then
                                buff = String.Format("<![CDATA[ {0} ]]>", buff)
                            End If
                            s.Write("<Cell>{0}</Cell>", buff)
                        Next
                        s.Write("</Row>" & vbCrLf)
                    Next
                    s.Write("</ClvExport>")
                End Using
            End Using
        Catch ex As Exception
            ex.Log(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Measures "|" alone and "|0|" in Calibri 11 and returns the difference, the pixel width added
    ''' by "0|". ExportToExcel divides pixel widths by it: a 120-pixel column with a difference of 8
    ''' becomes width 15.
    ''' </summary>
    Private Shared Function GetWidthFactor() As Decimal
        Const fontWidth As Single = 11
        Dim font As New Font("Calibri", fontWidth, FontStyle.Regular)
        Dim baseWidth = TextRenderer.MeasureText("|", font).Width
        Dim multiplier As Integer = 0
        Return TextRenderer.MeasureText("|" & multiplier.ToString() & "|", font).Width - baseWidth
    End Function

    ''' <summary>
    ''' An existing file is deleted first so the package starts empty. Row 1 holds bold headers and
    ''' data starts at row 2, in display order. A cell that fails to fill stays blank while the rest
    ''' continue. Save runs inside the Using block, so the package is written before it is disposed.
    ''' </summary>
    Friend Shared Sub ExportToExcel(ByVal ListView1 As ObjectListView, ByVal Path As String, ByVal SheetName As String)

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim newFile As New FileInfo(Path)
            If newFile.Exists Then
                newFile.Delete()
            End If
            Dim p As New OfficeOpenXml.ExcelPackage(newFile)
            Dim ws As OfficeOpenXml.ExcelWorksheet = p.Workbook.Worksheets.Add(SheetName)

            Using p
                Dim colIndex As Integer = 0
                For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                    colIndex += 1
                    ws.Cells(1, colIndex).Value = clm.Text
                    ws.Cells(1, colIndex).Style.Font.Bold = True
                    ws.Column(colIndex).Width = clm.Width / GetWidthFactor()
                Next
                Dim rowIndex As Integer = 1
                For i As Integer = 0 To ListView1.Items.Count - 1
                    Dim oItem As OLVListItem = CType(ListView1.Items(i), OLVListItem)
                    rowIndex += 1
                    colIndex = 0
                    For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                        colIndex += 1
                        Try

                            With ws.Cells(rowIndex, colIndex)
                                Dim si As ListViewItem.ListViewSubItem = oItem.SubItems(clm.Index)
                                .Value = si.Text
                                .Style.Font.Bold = si.Font.Bold
                            End With

                        Catch

                        End Try
                    Next
                Next
                p.Save()
            End Using
        Catch ex As Exception
            ex.Log(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' SheetName is not used here, and no exception handling wraps the export, so failures reach
    ''' the menu click handler.
    ''' </summary>
    Friend Shared Sub ExportToHtml(ByVal ListView1 As ObjectListView, ByVal Path As String, ByVal SheetName As String)

        Cursor.Current = Cursors.WaitCursor
        Dim Ex As New Html32XmlExport
        Ex.Export(ListView1, Path)
    End Sub

    ''' <summary>
    ''' Builds a landscape MigraDoc table with one column per displayed column, using pixel widths
    ''' as point widths. The header row is marked HeadingFormat so it repeats on each page. Data
    ''' cells copy subitem text, bold flag and font size. Any error is logged and no file is saved.
    ''' </summary>
    Friend Shared Sub ExportToPdf(ByVal ListView1 As ObjectListView, ByVal Path As String, ByVal SheetName As String)
        Try

            ' Create a MigraDoc document
            Dim doc As New MigraDocCore.DocumentObjectModel.Document()
            ' The True argument asks the renderer for Unicode text output.
            Dim pdfRenderer As New MigraDocCore.Rendering.PdfDocumentRenderer(True)

            doc.Info.Subject = "Export"
            doc.Info.Author = String.Empty

            ' Add a section to the document
            Dim sec As MigraDocCore.DocumentObjectModel.Section = doc.AddSection()
            sec.PageSetup.LeftMargin = "20"
            sec.PageSetup.RightMargin = "20"
            sec.PageSetup.TopMargin = "20"

            sec.PageSetup.Orientation = MigraDocCore.DocumentObjectModel.Orientation.Landscape

            Dim table As MigraDocCore.DocumentObjectModel.Tables.Table = sec.AddTable()
            table.Rows.LeftIndent = 0

            For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                Dim tableColumn1 As MigraDocCore.DocumentObjectModel.Tables.Column = table.AddColumn(MigraDocCore.DocumentObjectModel.Unit.FromPoint(clm.Width))
            Next


            Dim row1 As MigraDocCore.DocumentObjectModel.Tables.Row = table.AddRow()
            row1.HeadingFormat = True
            row1.Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Center
            row1.Format.Font.Bold = True

            Dim cellIndex As Integer = 0
            For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                row1.Cells(cellIndex).AddParagraph(clm.Text)
                row1.Cells(cellIndex).Borders.Width = 0.25
                row1.Cells(cellIndex).VerticalAlignment = MigraDocCore.DocumentObjectModel.Tables.VerticalAlignment.Center

                cellIndex += 1
            Next

            For i As Integer = 0 To ListView1.Items.Count - 1
                Dim oItem As OLVListItem = CType(ListView1.Items(i), OLVListItem)
                cellIndex = 0
                Dim row As MigraDocCore.DocumentObjectModel.Tables.Row = table.AddRow()
                ' cellIndex is advanced before use, so Cells(cellIndex - 1) is the zero-based cell
                ' for the current display column.
                For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                    cellIndex += 1
                    Try

                        With row.Cells(cellIndex - 1)
                            Dim si As ListViewItem.ListViewSubItem = oItem.SubItems(clm.Index)
                            Dim p = .AddParagraph()
                            p.AddFormattedText(si.Text)
                            .Format.Font.Bold = si.Font.Bold
                            .Format.Font.Size = si.Font.Size
                        End With

                    Catch

                    End Try
                Next
            Next

            doc.UseCmykColor = True

            ' Associate the MigraDoc document with a renderer
            pdfRenderer.Document = doc

            ' Layout and render document to PDF
            pdfRenderer.RenderDocument()

            ' Save the document...
            pdfRenderer.Save(Path)

        Catch ex As Exception
            ex.Log(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the "export" folder under the user's local application data and creates it on
    ''' demand, so ToFile and FromFile can use it directly.
    ''' </summary>
    Private Shared Function ListSettingsPath() As String
        Dim settingsPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "export")
        If Not Directory.Exists(settingsPath) Then
            Directory.CreateDirectory(settingsPath)
        End If
        Return settingsPath
    End Function

End Class

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single instance so settings access is thread-safe.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        ''' <summary>
        ''' Ensures the shutdown handler is attached once; the lock object guards the check.
        ''' </summary>
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        ''' <summary>
        ''' Double-checked locking attaches AutoSaveSettings to application shutdown on first
        ''' access, so settings are saved at exit when SaveMySettingsOnExit is on.
        ''' </summary>
        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace
