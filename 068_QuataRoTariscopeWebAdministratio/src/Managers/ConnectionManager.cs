/*
 * Opens PostgreSQL connections to the TCX database. GetConnection combines host, port and database
 * from Settings with the login kept by CredentialsManager and returns an already opened connection
 * that the caller disposes. CheckConnection tries caller-supplied values and only reports whether
 * opening worked.
 */
using Npgsql;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Models;
using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers
{
    public static class ConnectionManager
    {
        private const string CONNECTION_STRING_PATTERN = "Server={0};Port={1};Username={2};Password={3};Database={4}";

        public static NpgsqlConnection GetConnection(Settings settings)
        {
            var cred = CredentialsManager.GetCredentials();
            var cs = String.Format(CONNECTION_STRING_PATTERN, settings.Host, settings.Port, cred.UserName, cred.Password, settings.DatabaseName);

            try
            {
                var rv = new NpgsqlConnection(cs);
                rv.Open();
                return rv;
            }
            catch
            {
                // Open failures propagate, and DoWork catches and logs them.
                throw;
            }
        }

        public static bool CheckConnection(string Host, int Port, string UserName, string Password, string DatabaseName)
        {
            var cs = String.Format(CONNECTION_STRING_PATTERN, Host, Port, UserName, Password, DatabaseName);
            try
            {
                var cn = new NpgsqlConnection(cs);
                cn.Open();
                var rv = cn.State == System.Data.ConnectionState.Open;
                cn.Close();
                return rv;
            }
            catch
            {
                // Any failure, such as an unreachable host or a rejected login, reports false
                // instead of throwing.
                return false;
            }
        }
    }
}
