using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions
{
    public static class SqlConnectionExtensions
    {
        /// <summary>
        /// Runs one batch on an open connection with no time limit, as the duplicate search and
        /// delete need on large call tables, and returns the number of rows it touched.
        /// </summary>
        public static long SimpleExecute(this SqlConnection cn, string sql)
        {
            using (var cmd = new SqlCommand(sql, cn))
            {
                cmd.CommandTimeout = 0;
                return cmd.ExecuteNonQuery();
            }
        }
    }
}
