/*
 * Turns a DataTable into a string grid. Row 0 holds the column names and the later rows hold the
 * cell text, so 2 rows of 3 columns give a 3 by 3 array.
 */
using System.Data;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class DestinationsImportExtension
    {
        public static string[,] DataTableToArray(this DataTable dt)
        {
            string[,] array = new string[dt.Rows.Count + 1, dt.Columns.Count];

            for (int i = 0; i < dt.Columns.Count; i++)
            {
                array[0, i] = dt.Columns[i].ColumnName;
            }

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                for (int j = 0; j < dt.Columns.Count; j++)
                {
                    array[i + 1, j] = dt.Rows[i][j].ToString();
                }
            }

            return array;
        }
    }
}
