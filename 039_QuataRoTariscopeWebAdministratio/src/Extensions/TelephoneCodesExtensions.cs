/*
 * Flattens a DataTable into a string grid for display: row 0 holds the column names and each later
 * row holds the ToString text of each cell.
 */
using Newtonsoft.Json.Linq;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;
using System.Data;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Extensions
{
    public static class TelephoneCodesExtensions
    {

        public static string[,] DataTableToArray(this DataTable dt)
        {
            //Column Headers
            var holder = new string[dt.Rows.Count + 1, dt.Columns.Count];
            for (int j = 0; j < dt.Columns.Count; j++)
                holder[0, j] = dt.Columns[j].ColumnName;

            //Values foreach row and column
            for (int i = 0; i < dt.Rows.Count; i++)
                for (int j = 0; j < dt.Columns.Count; j++)
                    holder[i + 1, j] = dt.Rows[i][j].ToString();
            return holder;

        }

    }
}
