/*
 * Builds stored-procedure commands on a given connection. By default it asks the server for the
 * procedure's parameter list so callers can fill cmd.Parameters.
 */
using Microsoft.Data.SqlClient;

namespace QuataRo.FlowCollector.Aggregator
{
    class MSSQL
    {
        public static SqlCommand NewCommand(SqlConnection cn, string ProcedureName, bool DeriveParameters=true)
        {
            SqlCommand cmd = new SqlCommand(ProcedureName, cn);
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            if (DeriveParameters == true)
                SqlCommandBuilder.DeriveParameters(cmd);
            return cmd;
        }
    }
}
