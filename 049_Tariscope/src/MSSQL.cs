/*
 * Builds a stored-procedure command on the given connection, optionally filling its parameters
 * from the server.
 */
using System.Data;
using System.Data.SqlClient;

public class MSSQL
{
    public static SqlCommand NewCommand(SqlConnection cn, string ProcedureName, bool DeriveParameters = true)
    {
        SqlCommand cmd = new SqlCommand(ProcedureName, cn);
        cmd.CommandType = CommandType.StoredProcedure;
        if (DeriveParameters == true)
        {
            // Queries the server, so the connection must already be open.
            SqlCommandBuilder.DeriveParameters(cmd);
        }

        return cmd;
    }
}
