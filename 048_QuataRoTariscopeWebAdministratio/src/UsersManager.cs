using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// Serves as both the cookie-backed sort state for the user list and the source of the user
    /// table export.
    /// </summary>
    public class UsersManager : CookieBase<UserModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Gets or sets the users.
        /// </summary>
        /// <value>
        /// The users.
        /// </value>
        public List<UserModel> Users { get; set; }

        /// <summary>
        /// The columns
        /// </summary>
        public string[] ColumnHeaders = new string[] { "ID", "Name", "Email" };

        /// <summary>
        /// Gets or sets the style.
        /// </summary>
        /// <value>
        /// The style.
        /// </value>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        /// <summary>
        /// Initializes a new instance of the <see cref="UsersManager"/> class.
        /// </summary>
        public UsersManager() : base("Users")
        {
        }

        /// <summary>
        /// Initializes the columns.
        /// </summary>
        public override void InitColumns()
        {
            // Starts with an empty map, so no column visibility is stored for this list.
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// Sorts the specified list. defines the sorting arguments if the elements.
        /// </summary>
        /// <param name="list">The list.</param>
        /// <returns></returns>
        public override List<UserModel> Sort(List<UserModel> list)
        {
            // The sort keys are the header names "Name", "Email" and "Role", not the property
            // names, so "Email" sorts by Mail.
            switch (SortColumnName)
            {
                case "Name":
                    return IsAsc ? list.OrderBy(item => item.Name).ToList() : list.OrderByDescending(item => item.Name).ToList();
                case "Email":
                    return IsAsc ? list.OrderBy(item => item.Mail).ToList() : list.OrderByDescending(item => item.Mail).ToList();
                // Role can be sorted on even though it is not one of the exported columns.
                case "Role":
                    return IsAsc ? list.OrderBy(item => item.Role).ToList() : list.OrderByDescending(item => item.Role).ToList();
            }
            // An unset or unrecognised sort column returns the same list instance unchanged, not a
            // copy.
            return list;
        }

        #region Export
        /// <summary>
        /// Set by the caller and not read anywhere in this class.
        /// </summary>
        public ExportTo Format { get; set; }

        /// <summary>
        /// Gets the columns count.
        /// </summary>
        public int ColumnsCount => 3;

        /// <summary>
        /// Gets the rows count.
        /// </summary>
        public int RowsCount => Users.Count;

        /// <summary>
        /// Gets the cell style.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        public ExportStyle GetCellStyle(int row, int column)
        {
            // A row index of -1 stands for the header row, so headers get the head style and every
            // data row is styled by its user's admin flag.
            if (row != -1)
            {
                // Rows index straight into Users, so the export's row numbers must follow the
                // current order of this list.
                if (Users[row].IsAdmin)
                {
                    return Style.Value.GetBoldStyle();
                }
                else
                {
                    return Style.Value.GetRegularStyle();
                }
            }
            else
            {
                return Style.Value.GetHeadStyle();
            }
        }

        /// <summary>
        /// Gets the cell text.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    // Null values become an empty string, so the export never receives a null cell
                    // text.
                    return Users[row].ID ?? "";
                case 1:
                    return Users[row].Name ?? "";
                case 2:
                    return Users[row].Mail ?? "";
            }
            // Any column number outside 0 to 2 yields an empty cell instead of an exception.
            return String.Empty;
        }

        /// <summary>
        /// Gets the type of the cell.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        public Type GetCellType(int row, int column)
        {
            // Every cell, including the ID, is exported as text.
            return typeof(String);
        }

        /// <summary>
        /// Gets the column headers height.
        /// </summary>
        /// <returns></returns>
        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        /// <summary>
        /// Gets the name of the column.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        /// <summary>
        /// Gets a value indicating whether [column visible].
        /// </summary>
        /// <param name="column">The column.</param>
        /// <returns>
        ///   <c>true</c> if [column visible]; otherwise, <c>false</c>.
        /// </returns>
        public bool GetColumnVisible(int column)
        {
            return true;
        }

        /// <summary>
        /// Gets the width of the column.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        public int GetColumnWidth(int column)
        {
            // Every column has the same width, so the three columns come to 798 in total.
            return 266;
        }

        /// <summary>
        /// Gets the height of the row.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <returns></returns>
        public int GetRowHeight(int row)
        {
            return 20;
        }

        /// <summary>
        /// Gets a value indicating whether [row visible].
        /// </summary>
        /// <param name="row">The row.</param>
        /// <returns>
        ///   <c>true</c> if [row visible]; otherwise, <c>false</c>.
        /// </returns>
        public bool GetRowVisible(int row)
        {
            return true;
        }

        /// <summary>
        /// Gets the table style.
        /// </summary>
        /// <returns></returns>
        public ExportStyle GetTableStyle()
        {
            // The table default is the regular style, and admin rows override it with bold per
            // cell.
            return Style.Value.GetRegularStyle();
        }
        #endregion
    }
}
