/*
 * Static checks for the local machine and a SQL Server: whether a TCP port is listened on or
 * valid, whether a Windows service is installed, and whether a connection string opens.
 */
using System;
using System.Linq;
using System.Net.NetworkInformation;
using System.ServiceProcess;
using System.Windows.Forms;

using System.Data.SqlClient;

using TSWebAdmin.MainApp.Strings;

namespace TSWebAdmin.MainApp.Utils
{
    public class Helpers
    {
        public static bool IsPortFree(int port)
        {
            var ipGlobProps = IPGlobalProperties.GetIPGlobalProperties();
            // Only active TCP listeners count; a port used only by UDP or outgoing connections
            // reads as free, and the answer holds only at call time.
            var portList = ipGlobProps.GetActiveTcpListeners().Select(x => x.Port);

            return !portList.Contains(port);
        }

        /// <summary>
        /// This is an exact, case-sensitive match on the service name, not the display name.
        /// </summary>
        public static bool ServiceExist(string serviceName) =>
            ServiceController.GetServices().FirstOrDefault(s => s.ServiceName == serviceName) != null;

        public static bool IsServerConnected(string connectionString)
        {
            using var sqlConnection = new SqlConnection(connectionString);
            try
            {
                sqlConnection.Open();
                return true;
            }
            catch (SqlException)
            {
                return false;
            }
        }

        public static SqlConnection GetConnection(string connectionString)
        {
            // On success the caller owns the open connection and must dispose it; any failure
            // gives null.
            var sqlConnection = new SqlConnection(connectionString);
            try
            {
                sqlConnection.Open();
                return sqlConnection;
            }
            catch (Exception)
            {
                return null;
            }
        }

        public static bool ValidatePort(string port)
        {
            // "0", "70000" and "80a" fail here with the format message, while "8080" goes on to
            // the busy check.
            if (!int.TryParse(port, out int LocalPort) || LocalPort < 1 || LocalPort > 65535)
            {
                MessageBox.Show(
                    String.Format(Resource.IncorrectPortFormat, port),
                    Resource.Error,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error
                );
                return false;
            }

            if (!Helpers.IsPortFree(LocalPort))
            {
                MessageBox.Show(
                    String.Format(Resource.PortBusy, port),
                    Resource.Error,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error
                );
                return false;
            }

            return true;
        }
    }
}
