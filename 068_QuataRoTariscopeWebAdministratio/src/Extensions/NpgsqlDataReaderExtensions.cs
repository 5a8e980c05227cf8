/*
 * Reads a column by index from a PostgreSQL data reader as a date value. A database null, or any
 * failure while reading or casting, gives the type's default value instead of throwing.
 */
using Npgsql;
using NpgsqlTypes;
using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Extensions
{
    public static class NpgsqlDataReaderExtensions
    {
        public static NpgsqlDateTime GetNpgsqlDateTime(this NpgsqlDataReader rs, int i)
        {
            try {
                var x = rs[i];
                return x != DBNull.Value ? (NpgsqlDateTime)x : default(NpgsqlDateTime);
            } catch {
                return default(NpgsqlDateTime);
            }
        }

        public static DateTime GetCSharpDate(this NpgsqlDataReader rs, int i)
        {
            try
            {
                var x = rs[i];
                return x != DBNull.Value ? (DateTime)x : default;
            }
            catch
            {
                return default;
            }
        }
    }
}
