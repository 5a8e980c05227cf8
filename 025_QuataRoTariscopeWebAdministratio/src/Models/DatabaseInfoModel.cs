/*
 * Carries database server facts read from one SqlDataReader row: the version, the uptime in days,
 * the data and log sizes, and the server name. The reader constructor pulls each column by name
 * through DataReader. It then splits the reported server name into a host part and an instance
 * part. The parameterless constructor leaves every property at its default.
 */
using Microsoft.Data.SqlClient;

using Newtonsoft.Json;

using QuataRo.Shared.Components;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public class DatabaseInfoModel
    {
        public string DBSize { get; set; }
        public string LogSize { get; set; }
        public string ServerName { get; set; }
        public string? SQLName { get; set; }
        public string Version { get; set; }
        public int UptimeDays { get; set; }

        public DatabaseInfoModel()
        {
        }

        public DatabaseInfoModel(SqlDataReader rs)
        {
            Version = DataReader.GetString(rs, "Version");
            UptimeDays = DataReader.GetInt32(rs, "UptimeDays");
            DBSize = DataReader.GetString(rs, "DBSize");
            LogSize = DataReader.GetString(rs, "LogSize");
            ReadServerName(DataReader.GetString(rs, "ServerName"));
        }

        /// <summary>
        /// Splits on the backslash, so "HOST\INSTANCE" gives ServerName "HOST" and SQLName
        /// "INSTANCE". A name with no backslash becomes ServerName whole, with SQLName null. Any
        /// parts after a second backslash are dropped.
        /// </summary>
        private void ReadServerName(string Readed)
        {
            var Temp = Readed.Split('\\');
            if (Temp.Length > 1)
            {
                ServerName = Temp[0];
                SQLName = Temp[1];
            }
            else
            {
                ServerName = Readed;
                SQLName = null;
            }
        }
    }
}
