using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// cn.NewQuery(text) is MSSQL.NewQuery(cn, text) written on the connection.
    /// </summary>
    public static class SqlConnectionExtensions
    {
        public static SqlCommand NewQuery(this SqlConnection cn, string text, int commandTimeout = 30)
        {
            return MSSQL.NewQuery(cn, text, commandTimeout);
        }
    }
}
