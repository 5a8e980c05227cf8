using Microsoft.Data.SqlClient;
using System.Data;

namespace QuataRo.Tariscope.WebAdministration.Share
{
    /// <summary>
    /// Métodos auxiliares de ADO.NET para SQL Server
    /// </summary>
    public static class MSSQL
    {
        /// <summary>
        /// Crea un nuevo SqlCommand con el nombre del procedimiento almacenado indicado
        /// </summary>
        /// <param name="cn"></param>
        /// <param name="ProcName"></param>
        /// <param name="ReadParams"></param>
        /// <returns></returns>
        public static SqlCommand NewCommand(SqlConnection cn, string ProcName, bool ReadParams = true)
        {
            SqlCommand cmd = new SqlCommand(ProcName, cn) { CommandType = CommandType.StoredProcedure };
            if (ReadParams)
            {
                // DeriveParameters queries the server for the procedure's parameters, so the
                // connection must already be open; GetConnection opens it.
                SqlCommandBuilder.DeriveParameters(cmd);
            }
            return cmd;
        }

        /// <summary>
        /// Crea un nuevo SqlCommand con la consulta de texto indicada
        /// </summary>
        /// <param name="cn"></param>
        /// <param name="Text"></param>
        /// <param name="CommandTimeout"></param>
        /// <returns></returns>
        public static SqlCommand NewQuery(SqlConnection cn, string Text, int CommandTimeout = 30)
        {
            // CommandTimeout is in seconds; 0 means wait indefinitely.
            return new SqlCommand(Text, cn) { CommandTimeout = CommandTimeout};
        }

        /// <summary>
        /// Devuelve y abre una conexión a la base de datos
        /// </summary>
        /// <param name="CnString"></param>
        /// <returns></returns>
        public static SqlConnection GetConnection(string CnString)
        {
            // The returned connection is already open and the caller owns it and must dispose it.
            var cn = new SqlConnection(CnString);
            cn.Open();
            return cn;            
        }
    }
}
