/*
 * Writes fraud notifications through a stored procedure and checks for existing ones by reading
 * GlobalNotifications. Both sides use type 7 and an unresolved flag of 0, and the model travels as
 * JSON in the data field.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Fraud.Connector.Interfaces;
using QuataRo.Fraud.Models;
using QuataRo.Tariscope.WebAdministration.Share;
using System;

namespace QuataRo.Fraud.Connector.Managers
{
    internal class TariscopeNotificator : INotificator
    {
        private readonly SqlConnection cn;

        public TariscopeNotificator(string ConnectionString)
        {
            cn = MSSQL.GetConnection(ConnectionString);
        }

        /// <summary>
        /// Errors are logged and swallowed, so the caller cannot tell whether the notification was
        /// written.
        /// </summary>
        public void CreateNotification(NotificationModel model)
        {
            try
            {
                using (SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_notificatioadd", true))
                {
                    cmd.Parameters["@type"].Value = 7;
                    cmd.Parameters["@resolved"].Value = 0;
                    cmd.Parameters["@data"].Value = JsonConvert.SerializeObject(model);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Deserializes the Data of every unresolved type 7 row and compares abonent and DID, so
        /// the cost grows with the number of open notifications. Returns true on the first match,
        /// and false on no match or on any error.
        /// </summary>
        public bool IsExist(int AbonentID, int DID)
        {
            try
            {
                using (SqlCommand cmd = MSSQL.NewQuery(cn, String.Format("select * from GlobalNotifications where Type = 7 and Resolved = 0")))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while(reader.Read())
                        {
                            NotificationModel model = JsonConvert.DeserializeObject<NotificationModel>((string)reader["Data"]);
                            if (model.AbonentID == AbonentID && model.DID == DID)
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return false;
        }
    }
}
