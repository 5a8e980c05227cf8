/*
 * Saves one small in-memory table with the Excel, PDF, HTML and text writers and checks each file.
 * Each test gets its own temporary folder, made by the constructor and deleted with its contents
 * by Dispose. Saves go through a helper that reads success from the SaveFinished event. The hidden
 * middle column's text must appear in no file, and the markup and quote characters test each
 * format's escaping.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using OfficeOpenXml;
using QuataRo.Shared.Export;
using Xunit;

public class ExportTests : IDisposable
{
    /// <summary>
    /// Three columns, the middle one hidden; a number, a hidden text and a text with markup and
    /// quote characters.
    /// </summary>
    private class Table : ITariscopeExportTable
    {
        private readonly string[] _names = { "Number", "Hidden", "Text" };
        private readonly string[][] _rows = { new[] { "42", "secret", "a<b & it's" }, new[] { "7", "secret", "plain" } };
        /// <summary>
        /// One Font is shared by every style, and the PDF test must supply its font file.
        /// </summary>
        private readonly Font _font = new Font("DejaVu Sans", 10);

        public int ColumnsCount => 3;
        public int RowsCount => _rows.Length;
        /// <summary>
        /// Column 0 is declared int so the Excel writer can store numbers; the other columns are
        /// text.
        /// </summary>
        public Type GetCellType(int row, int column) => column == 0 ? typeof(int) : typeof(string);
        public string GetColumnName(int column) => _names[column];
        public int GetColumnWidth(int column) => 96;
        public int GetColumnHeadersHeight() => 20;
        public bool GetColumnVisible(int column) => column != 1;
        public bool GetRowVisible(int row) => true;
        public int GetRowHeight(int row) => 15;
        public string GetCellText(int row, int column) => _rows[row][column];
        public ExportStyle GetTableStyle() => Style();
        public ExportStyle GetCellStyle(int row, int column) => Style();

        private ExportStyle Style() => new ExportStyle
        {
            Font = _font,
            BackColor = Color.White,
            ForeColor = Color.Black,
            HorizontalAlignment = CellAlignmentHorizontal.Left,
            VerticalAlignment = CellAlignmentVertical.Middle
        };
    }

    /// <summary>
    /// xUnit makes a new instance per test, so each test gets its own folder.
    /// </summary>
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "export-tests-" + Guid.NewGuid().ToString("N"));

    public ExportTests()
    {
        Directory.CreateDirectory(_dir);
    }

    public void Dispose()
    {
        Directory.Delete(_dir, true);
    }

    /// <summary>
    /// result stays null unless SaveFinished fires before Save returns. Null and false both count
    /// as failure.
    /// </summary>
    private static bool Save(TariscopeExportBase writer, string path)
    {
        bool? result = null;
        writer.SaveFinished += (s, e) => result = e.Successful;
        writer.Save(path);
        return result == true;
    }

    [Fact]
    public void Xlsx_HasHeaderAndTypedRows_WithoutHiddenColumns()
    {
        // The extension is added by the writer.
        Assert.True(Save(new ExcelWriter(new Table()), Path.Combine(_dir, "calls")));

        using var package = new ExcelPackage(new FileInfo(Path.Combine(_dir, "calls.xlsx")));
        var sheet = package.Workbook.Worksheets.First();
        Assert.Equal("Number", sheet.Cells[1, 1].Value);
        Assert.Equal("Text", sheet.Cells[1, 2].Value);
        // Stored as a number, not as text (a workbook reads numbers back as double).
        Assert.Equal(42d, sheet.Cells[2, 1].Value);
        Assert.Equal("a<b & it's", sheet.Cells[2, 2].Value);
        // With the hidden column left out, only two columns are written.
        Assert.Null(sheet.Cells[1, 3].Value);
    }

    [Fact]
    public void Xlsx_SavedAgainOverAnExistingFile_ReplacesIt()
    {
        string path = Path.Combine(_dir, "calls.xlsx");
        Assert.True(Save(new ExcelWriter(new Table()), path));

        // Saved to the same path again. One worksheet that still has the header shows the file was
        // replaced, not added to.
        Assert.True(Save(new ExcelWriter(new Table()), path));

        using var package = new ExcelPackage(new FileInfo(path));
        var sheet = Assert.Single(package.Workbook.Worksheets);
        Assert.Equal("Number", sheet.Cells[1, 1].Value);
    }

    [Fact]
    public void Xlsx_CancelledSave_LeavesNoFileAndReportsFailure()
    {
        var writer = new ExcelWriter(new Table());
        // Cancelled before Save is called.
        writer.Cancel();

        Assert.False(Save(writer, Path.Combine(_dir, "cancelled.xlsx")));
        Assert.False(File.Exists(Path.Combine(_dir, "cancelled.xlsx")));
    }

    [Fact]
    public void Pdf_IsADocumentWithPages()
    {
        // The writer looks for font files in %SystemRoot%\fonts, as on Windows; here that folder
        // is made with the one font the table uses.
        string root = Path.Combine(_dir, "root");
        // Joined with a literal backslash, not Path.Combine, to match the writer's
        // %SystemRoot%\fonts path. On Linux this makes one folder whose name contains a backslash.
        string fonts = root + "\\fonts";
        Directory.CreateDirectory(fonts);
        File.Copy("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", Path.Combine(fonts, "DejaVuSans.ttf"));
        Environment.SetEnvironmentVariable("SystemRoot", root);

        string path = Path.Combine(_dir, "calls.pdf");
        Assert.True(Save(new QuataRo.Shared.Export.PdfWriter(new Table()), path));

        // Checks the file signature, then that both rows fit on one page.
        Assert.StartsWith("%PDF", File.ReadAllText(path).Substring(0, 4));
        var reader = new iTextSharp.text.pdf.PdfReader(path);
        Assert.Equal(1, reader.NumberOfPages);
        reader.Close();
    }

    [Fact]
    public void Html_EncodesCellsAndSkipsHiddenColumns()
    {
        string path = Path.Combine(_dir, "calls.html");
        Assert.True(Save(new HtmlWriter(new Table()), path));

        string html = File.ReadAllText(path);
        Assert.StartsWith("<!DOCTYPE html>", html);
        // The <, & and apostrophe characters are written as entities.
        Assert.Contains("a&lt;b &amp; it&#39;s</td>", html);
        Assert.DoesNotContain("secret", html);
        Assert.EndsWith("</body>\n</html>", html);
    }

    [Fact]
    public void Text_WritesHeaderAndQuotesSpecialValues()
    {
        string path = Path.Combine(_dir, "calls.txt");
        Assert.True(Save(new QuataRo.Shared.Export.TextWriter(new Table()), path));

        // Semicolon separators, \n line ends and no hidden column. The special value is wrapped in
        // single quotes with its inner quote doubled, while plain stays bare.
        Assert.Equal("Number;Text\n42;'a<b & it''s'\n7;plain\n", File.ReadAllText(path));
    }
}
