using Npgsql;

namespace QuataRo.Tariscope.WebAdministration.Share
{
    /// <summary>
    /// Métodos auxiliares de ADO.NET para PostgreSQL
    /// </summary>
    public static class NPGSQL
    {
        /// <summary>
        /// Prefijo para los métodos de Tariscope en PostgreSQL
        /// </summary>
        public const string PREFIX = "NPGSQL_";

        /// <summary>
        /// Devuelve una conexión a la base de datos
        /// </summary>
        /// <param name="ConnectionString"></param>
        /// <returns></returns>
        public static NpgsqlConnection GetConnection(string ConnectionString)
        {
            // Unlike the SQL Server helper, this connection is returned unopened; the caller must
            // call Open and dispose it.
            return new NpgsqlConnection(ConnectionString);
        }
    }
}
