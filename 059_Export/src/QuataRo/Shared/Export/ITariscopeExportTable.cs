/*
 * A read-only grid that exporters query by row and column index for sizes, visibility, text, types
 * and styles. PdfWriter passes row -1 to GetCellStyle to get header styles.
 */
using System;

namespace QuataRo.Shared.Export
{
    public interface ITariscopeExportTable
    {
        #region Properties

        int ColumnsCount { get; }

        int RowsCount { get; }

        #endregion Properties

        #region Methods

        Type GetCellType(int row, int column);
        string GetColumnName(int column);
        int GetColumnWidth(int column);
        int GetColumnHeadersHeight();
        bool GetColumnVisible(int column);
        bool GetRowVisible(int row);
        int GetRowHeight(int row);
        string GetCellText(int row, int column);
        ExportStyle GetTableStyle();
        ExportStyle GetCellStyle(int row, int column);

        #endregion Methods
    }
}
