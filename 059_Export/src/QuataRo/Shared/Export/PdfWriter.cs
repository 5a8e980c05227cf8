/*
 * Exports an ITariscopeExportTable to a PDF file with iTextSharp, cutting it into page-sized table
 * pieces. Save maps the page settings to an iText size and opens the document. GetTables then
 * splits the visible columns into parts that fit the usable width and builds each part page by
 * page with GetPdfTable, which stops a piece when IsLastRow says the next row won't fit. The
 * pieces are reordered so column slices of the same rows are adjacent, and each goes on its own
 * page. Cell fonts come from GetFont, which matches font names against TrueType files and caches
 * the resulting BaseFont.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Text;
using System.IO;
using System.Linq;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace QuataRo.Shared.Export
{
    public class PdfWriter : TariscopeExportBase
    {
        #region Public Fields

        #endregion Public Fields

        #region Private Fields

        /// <summary>
        /// Full paths of the TrueType files found under %SystemRoot%\fonts at construction; GetFont
        /// scans them in this order when a font is not cached yet.
        /// </summary>
        private readonly List<string> _fontsFilesNames;
        /// <summary>
        /// Cache of System.Drawing fonts already matched to iText BaseFonts, searched linearly;
        /// GetFont adds entries only after a file matches.
        /// </summary>
        private readonly List<KeyValuePair<System.Drawing.Font, BaseFont>> _fontsFiles;
        /// <summary>
        /// Set by RefreshPageSize at the start of each Save and passed to the iText Document, whose
        /// PageSize the layout code then reads back.
        /// </summary>
        private iTextSharp.text.Rectangle _pdfPageSize;

        #endregion Private Fields


        #region Protected Properties

        protected override string DefaultExtension { get; } = ".pdf";

        #endregion Protected Properties

        #region Ctors

        public PdfWriter(ITariscopeExportTable table)
            : base(table)
        {
            _fontsFiles = new List<KeyValuePair<System.Drawing.Font, BaseFont>>();
            // The "*.ttf*" pattern takes every file whose extension starts with .ttf; the list is
            // built once per writer instance.
            var dirInfo = new DirectoryInfo(Environment.GetEnvironmentVariable("SystemRoot") + "\\fonts");

            _fontsFilesNames = dirInfo.GetFiles("*.ttf*").Select(x => x.FullName).ToList();

            PageSizeInfo = new PageData();
        }

        #endregion Ctors

        #region Public Overriden Methods

        /// <summary>
        /// Maps PageSizeInfo.Size to the matching iText size, then rotates it for landscape.
        /// Because the switch reassigns the field before rotating, repeated Saves never rotate an
        /// already rotated size. If Size holds a value no case matches, the previous field value
        /// stays, and in landscape a still-null field falls back to A4.
        /// </summary>
        private void RefreshPageSize()
        {
            switch (PageSizeInfo.Size)
            {
                case PageSize.A0:
                    _pdfPageSize = iTextSharp.text.PageSize.A0;
                    break;
                case PageSize.A1:
                    _pdfPageSize = iTextSharp.text.PageSize.A1;
                    break;
                case PageSize.A2:
                    _pdfPageSize = iTextSharp.text.PageSize.A2;
                    break;
                case PageSize.A3:
                    _pdfPageSize = iTextSharp.text.PageSize.A3;
                    break;
                case PageSize.A4:
                    _pdfPageSize = iTextSharp.text.PageSize.A4;
                    break;
                case PageSize.A5:
                    _pdfPageSize = iTextSharp.text.PageSize.A5;
                    break;
                case PageSize.A6:
                    _pdfPageSize = iTextSharp.text.PageSize.A6;
                    break;
            }

            if (PageSizeInfo.Orientation == PageOrientation.Landscape)
            {
                _pdfPageSize = (_pdfPageSize ?? iTextSharp.text.PageSize.A4).Rotate();
            }
        }

        public override void Save(string path)
        {
            try
            {
                // Has to run before the Document is created, because its constructor takes
                // _pdfPageSize.
                RefreshPageSize();
                ValidateExtension(ref path);
                using (var file = new FileStream(path, FileMode.Create))
                {
                    // Margins are turned into floats by parsing their string form; GetTables and
                    // IsLastRow read the same margins again, so both measure the same printable
                    // area.
                    using (var pdfDoc = new iTextSharp.text.Document(_pdfPageSize, float.Parse(PageSizeInfo.MarginLeft.ToString()), float.Parse(PageSizeInfo.MarginRight.ToString()), float.Parse(PageSizeInfo.MarginTop.ToString()), float.Parse(PageSizeInfo.MarginBottom.ToString())))
                    {
                        // Binds the document to the file stream; this must come before Open so the
                        // content goes into the file.
                        iTextSharp.text.pdf.PdfWriter.GetInstance(pdfDoc, file);
                        pdfDoc.Open();
                        var tables = GetTables(pdfDoc);

                        // Null means _cancelled was seen while building tables; the exception
                        // jumps to the catch, which deletes the partial file.
                        if (tables == null)
                        {
                            throw new OperationCanceledException();
                        }

                        // Each piece is followed by NewPage, so every column slice of every row
                        // range gets its own page.
                        for (int i = 0; i < tables.Count; i++)
                        {
                            pdfDoc.Add(tables[i]);
                            pdfDoc.NewPage();
                        }
                    }
                }
                OnSaveFinished(new SaveEventArgs(true));
            }
            catch (Exception)
            {
                // Any failure, cancellation included, removes the file at the path as adjusted by
                // ValidateExtension and reports SaveFinished with false.
                File.Delete(path);
                OnSaveFinished(new SaveEventArgs(false));
            }
        }

        #endregion Public Overriden Methods

        #region Private Methods

        /// <summary>
        /// Builds all page-sized pieces. For each column part, GetPdfTable is called repeatedly and
        /// advances startRow through its ref parameter until every row is placed, so each returned
        /// table is one page of that part. Returns null as soon as GetPdfTable reports
        /// cancellation.
        /// </summary>
        List<PdfPTable> GetTables(iTextSharp.text.Document pdfDoc)
        {
            var partsCount = GetTablePartsCount(float.Parse((pdfDoc.PageSize.Width - PageSizeInfo.MarginLeft - PageSizeInfo.MarginRight).ToString()));
            var tables = new List<PdfPTable>();
            if (partsCount.Count == 0)
            {
                partsCount.Add(_table.ColumnsCount);
            }
            // A leading 0 appears when the visible column at index 0 alone is wider than the
            // usable width; removing it avoids an empty part from column 0 to 0.
            if (partsCount[0] == 0)
            {
                partsCount.Remove(partsCount[0]);
            }
            var startCol = 0;
            for (int i = 0; i < partsCount.Count; i++)
            {
                for (int startRow = 0; startRow < _table.RowsCount;)
                {
                    var table = GetPdfTable(pdfDoc, startCol, partsCount[i], ref startRow, partsCount.Count);
                    //Эта ситуация возникает когда закрывают форму вывода в pdf, до того, как закончится выполнение метода
                    if (table == null)
                    {
                        return null;
                    }
                    // A table holding only the header row has no data rows and is dropped.
                    if (table.Rows.Count > 1)
                    {
                        tables.Add(table);
                    }
                }
                // The values are exclusive end indices, so the next part starts where this one
                // ended.
                startCol = partsCount[i];
            }
            // Reorders the pieces from part-major to page-major, so the column slices of the same
            // rows land on consecutive pages. Example with 2 parts of 3 pages each:
            // [A1,A2,A3,B1,B2,B3] becomes [A1,B1,A2,B2,A3,B3].
            var result = new List<PdfPTable>();
            // Page breaks depend only on the header and row heights, which are the same for every
            // part, so each part yields the same page count and the division is even.
            var tablesInParts = tables.Count / partsCount.Count;
            for (int j = 0; j < tablesInParts; j++)
            {
                for (int i = 0; i < partsCount.Count; i++)
                {
                    var ind = j + i * tablesInParts;
                    result.Add(tables[ind]);
                }
            }

            return result;
        }

        /// <summary>
        /// Builds one page-sized table for columns startColumn up to, but not including, endColumn,
        /// beginning at startRow. startRow is advanced by ref past each finished row, so the caller
        /// resumes where this page stopped. count is the number of column parts and only drives the
        /// progress value. Returns null when cancelled.
        /// </summary>
        PdfPTable GetPdfTable(iTextSharp.text.Document pdfDoc, int startColumn, int endColumn, ref int startRow, int count)
        {
            var part = 0;
            var columnWidths = new List<float>();
            for (int i = startColumn; i < endColumn; i++)
            {
                if (_table.GetColumnVisible(i))
                {
                    columnWidths.Add(_table.GetColumnWidth(i));
                }
            }

            // Only visible columns get a width. LockedWidth with SetTotalWidth turns these into
            // absolute widths, so AbsoluteWidths lines up index by index with the visible columns.
            var pdfTable = new PdfPTable(columnWidths.ToArray());
            var color = _table.GetTableStyle().BackColor;
            pdfTable.DefaultCell.BackgroundColor = new BaseColor(color.R, color.G, color.B, color.A);
            pdfTable.LockedWidth = true;
            pdfTable.SetTotalWidth(columnWidths.ToArray());
            pdfTable.SetWidths(columnWidths.ToArray());
            // The header row is added first, so TotalHeight already includes it when IsLastRow
            // runs.
            AddColumnsTitle(pdfTable, startColumn, endColumn, iTextSharp.text.BaseColor.LightGray);

            //Устраивает процент выполнения и для PDF
            var timeStamp = DateTime.Now;

            while (startRow < _table.RowsCount)
            {
                int hiddenColumnsCount = 0;

                if (_cancelled)
                {
                    return null;
                }
                // part grows whenever startRow is a multiple of count; with 2 parts it rises at
                // rows 0, 2 and 4, and it is the value handed to ShowProgressTimer.
                if (startRow % count == 0)
                {
                    part++;
                }
                ShowProgressTimer(ref timeStamp, part);
                // Each PDF row is two units taller than the table's row height.
                var rowHeight = _table.GetRowHeight(startRow) + 2;

                for (int column = startColumn; column < endColumn; column++)
                {
                    var style = _table.GetCellStyle(startRow, column);

                    // This check runs before every cell, but TotalHeight counts only finished
                    // rows, so in effect the first column of a row decides. Returning here leaves
                    // startRow unchanged, and the whole row moves to the next page.
                    if (IsLastRow(pdfDoc, pdfTable.TotalHeight, rowHeight))
                    {
                        return pdfTable;
                    }
                    var cellText = _table.GetCellText(startRow, column);
                    if (_table.GetColumnVisible(column))
                    {
                        var cellFont = new iTextSharp.text.Font(GetFont(style.Font), style.Font.Size, ConvertFontStyle(style.Font), new BaseColor(style.ForeColor.R, style.ForeColor.G, style.ForeColor.B, style.ForeColor.A));
                        // The column's position among the part's visible columns, used to pick its
                        // absolute width. Example: startColumn 2 with column 2 hidden and column 3
                        // visible gives 3 - 2 - 1 = 0.
                        var indexInPdf = column - startColumn - hiddenColumnsCount;

                        if (indexInPdf < 0)
                        {
                            indexInPdf = 0;
                        }

                        PdfPCell pdfCell = new PdfPCell(new Phrase(GetOneRowString(cellText, style.Font,pdfTable.AbsoluteWidths.ToList()[indexInPdf]), cellFont))
                        {
                            FixedHeight = rowHeight
                        };


                        // Color.Empty means the style sets no background, so the cell keeps
                        // iText's default.
                        if (style.BackColor != Color.Empty)
                        {
                            pdfCell.BackgroundColor = new iTextSharp.text.BaseColor(style.BackColor.R, style.BackColor.G, style.BackColor.B, style.BackColor.A);
                        }
                        // NoWrap together with FixedHeight keeps each cell to a single line of the
                        // row's height.
                        pdfCell.NoWrap = true;
                        pdfCell.VerticalAlignment = ConvertAlignmentV(style.VerticalAlignment);
                        pdfCell.HorizontalAlignment = ConvertAlignmentH(style.HorizontalAlignment);
                        pdfTable.AddCell(pdfCell);
                    }
                    else
                    {
                        // Counts the hidden columns passed so far, so indexInPdf skips them.
                        hiddenColumnsCount++;
                    }
                }
                startRow++;
            }
            return pdfTable;
        }

        /// <summary>
        /// True when adding a row of rowHeight would exceed the printable height, which is the page
        /// height minus the top and bottom margins. Example: a page 842 high with 36 margins leaves
        /// 770; a table at 750 plus a 22 row needs 772.25, so the row goes to a new page.
        /// </summary>
        bool IsLastRow(iTextSharp.text.Document pdfDoc, float tableHeight, float rowHeight)
        {
            //в версии itextSharp 5.5.3.0 и выше нельзя получить кол-во страниц.
            //поэтому реализация добавления 2 страниц отменяется,
            //вместо этого к высоте таблицы прибавляется 0.25
            if (pdfDoc.PageSize.Height - pdfDoc.BottomMargin - pdfDoc.TopMargin < tableHeight + rowHeight + 0.25)
            {
                return true;
            }
            return false;
        }

        //метод позволяет посчитать на какие части необходимо разделить таблицу, чтобы все столбцы поместились в pdf документ
        List<int> GetTablePartsCount(float pdfDocWidth)
        {
            // Greedy packing: visible column widths are summed, and when the next column would
            // exceed the width, a boundary is recorded at that column and the sum restarts.
            // Boundaries are exclusive end indices closed by ColumnsCount, and hidden columns
            // never start a part. Example: widths 100, 200, 150 on 300 give [2, 3], meaning
            // columns 0-1 and then column 2.
            var result = new List<int>();
            float width = 0;
            for (int i = 0; i < _table.ColumnsCount; i++)
            {
                if (_table.GetColumnVisible(i))
                {
                    var columnWidth = _table.GetColumnWidth(i);
                    if (width + columnWidth > pdfDocWidth)
                    {
                        width = 0;
                        result.Add(i);
                    }
                    width += columnWidth;
                }
            }
            result.Add(_table.ColumnsCount);
            return result;
        }

        int ConvertAlignmentH(CellAlignmentHorizontal alignment)
        {
            switch (alignment)
            {
                case CellAlignmentHorizontal.Center:
                    return Element.ALIGN_CENTER;
                case CellAlignmentHorizontal.Left:
                    return Element.ALIGN_LEFT;
                case CellAlignmentHorizontal.Right:
                    return Element.ALIGN_RIGHT;
            }
            // Reached for Empty or any value outside the enum, giving -1 instead of an iText
            // constant.
            return -1;
        }

        int ConvertAlignmentV(CellAlignmentVertical alignment)
        {
            switch (alignment)
            {
                case CellAlignmentVertical.Bottom:
                    return Element.ALIGN_BOTTOM;
                case CellAlignmentVertical.Middle:
                    return Element.ALIGN_MIDDLE;
                case CellAlignmentVertical.Top:
                    return Element.ALIGN_TOP;
            }
            // Reached for Empty or any value outside the enum, giving -1.
            return -1;
        }


        void AddColumnsTitle(PdfPTable pdfTable, int startColumn, int endColumn, BaseColor color)
        {
            // Header cells for the part's visible columns are built like the data cells, but with
            // the caller's background, a 1-unit border and the table's header height.
            var hiddenColumns = 0;
            for (int i = startColumn; i < endColumn; i++)
            {
                if (_table.GetColumnVisible(i))
                {
                    // Row index -1 asks the table for this column's header style.
                    var style = _table.GetCellStyle(-1, i);
                    var cellFont = new iTextSharp.text.Font(GetFont(style.Font), style.Font.Size, ConvertFontStyle(style.Font), new BaseColor(style.ForeColor.R, style.ForeColor.G, style.ForeColor.B, style.ForeColor.A));
                    var indexInPdf = i - startColumn - hiddenColumns;

                    if (indexInPdf < 0)
                    {
                        indexInPdf = 0;
                    }

                    PdfPCell cell = new PdfPCell(new Phrase(GetOneRowString(_table.GetColumnName(i), style.Font, pdfTable.AbsoluteWidths.ToList()[indexInPdf]), cellFont))
                    {
                        BackgroundColor = color,
                        BorderWidth = 1,
                        NoWrap = true,
                        FixedHeight = _table.GetColumnHeadersHeight(),
                        VerticalAlignment = ConvertAlignmentV(style.VerticalAlignment),
                        HorizontalAlignment = ConvertAlignmentH(style.HorizontalAlignment)
                    };
                    pdfTable.AddCell(cell);
                }
                else
                {
                    hiddenColumns++;
                }
            }
        }

        BaseFont GetFont(System.Drawing.Font font)
        {
            // A null font falls back to the first cached BaseFont, which exists only after an
            // earlier lookup has succeeded.
            if (font == null)
            {
                return _fontsFiles[0].Value;
            }

            // == on System.Drawing.Font compares references, so only the same Font object hits the
            // cache. A miss yields the default pair, whose Value is null.
            var find = _fontsFiles.FirstOrDefault(x => x.Key == font).Value;

            if (find != null)
            {
                return find;
            }

            // Loads each file to read its first family name and compares that with the font's
            // name. The first match becomes an embedded Identity-H BaseFont and is cached under
            // this Font object.
            foreach (var path in _fontsFilesNames)
            {
                PrivateFontCollection pfc = new PrivateFontCollection();
                pfc.AddFontFile(path);

                if (pfc.Families[0].Name == font.Name)
                {
                    var item = BaseFont.CreateFont(path, BaseFont.IDENTITY_H, true);
                    var kvPair = new KeyValuePair<System.Drawing.Font, BaseFont>(font, item);
                    _fontsFiles.Add(kvPair);
                    return kvPair.Value;
                }
            }
            // No file in the fonts folder has a matching family name.
            return null;
        }

        /// <summary>
        /// Combinations are tested before single flags, and the first match wins: Bold with Italic,
        /// then Underline with Strikeout, then Bold, Italic, Underline and Strikeout alone. Other
        /// mixes keep a single flag; for example, Bold with Underline gives only BOLD.
        /// </summary>
        int ConvertFontStyle(System.Drawing.Font font)
        {
            if (font.Bold && font.Italic)
            {
                return iTextSharp.text.Font.ITALIC | iTextSharp.text.Font.BOLD;
            }
            if (font.Underline && font.Strikeout)
            {
                return iTextSharp.text.Font.STRIKETHRU | iTextSharp.text.Font.UNDERLINE;
            }
            if (font.Bold)
            {
                return iTextSharp.text.Font.BOLD;
            }
            if (font.Italic)
            {
                return iTextSharp.text.Font.ITALIC;
            }
            if (font.Underline)
            {
                return iTextSharp.text.Font.UNDERLINE;
            }
            if (font.Strikeout)
            {
                return iTextSharp.text.Font.STRIKETHRU;
            }
            return iTextSharp.text.Font.UNDEFINED;
        }

        private string GetOneRowString(string text, System.Drawing.Font font, float width)
        {
            return text;
        }

        #endregion Private Methods


    }
}
