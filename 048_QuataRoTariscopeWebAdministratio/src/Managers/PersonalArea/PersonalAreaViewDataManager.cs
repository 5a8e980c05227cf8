/*
 * Presents a DisplayViewModel as a table for the export code. Column names, cell text and cell
 * types come straight from DataFroExport, while sizes, visibility and styles are fixed.
 * DataFroExport must be set before any member other than Format and Style is used.
 */
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea
{
    public class PersonalAreaViewDataManager : Export.IExport, ITariscopeExportTable
    {
        public TariscopeViews.Models.DisplayViewModel DataFroExport;

        public Export.ExportTo Format { get; set; }

        public int ColumnsCount => DataFroExport.Columns.Count;

        public int RowsCount => DataFroExport.Rows.Count;

        public Lazy<Export.ExportStyleWraper> Style { get; set; } = new Lazy<Export.ExportStyleWraper>();

        public Type GetCellType(int row, int column)
        {
            // The type depends only on the column: RowsType holds one type name per column,
            // resolved with Type.GetType, which gives null for a name it cannot find.
            return Type.GetType(DataFroExport.RowsType[column]);
        }

        public string GetColumnName(int column)
        {
            return DataFroExport.Columns[column];
        }

        public int GetColumnWidth(int column)
        {
            // When Format is its default value, the columns split a width of 800 equally, so 4
            // columns get 200 each; any other format gives every column 200.
            return Format != default(Export.ExportTo) ? 200 : 800 / DataFroExport.Columns.Count;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            return true;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        public string GetCellText(int row, int column)
        {
            // Null cells are exported as empty strings.
            return DataFroExport.Rows[row][column]?.ToString()??"";
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 stands for the header row and gets the head style; every other row shares the
            // regular style.
            return row==-1?Style.Value.GetHeadStyle():Style.Value.GetRegularStyle();
        }
    }

}
