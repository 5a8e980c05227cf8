/*
 * Runs a SQL text taken from the widget configuration and shows its first value through a format
 * string. By default, it counts the rows of Abonents and formats the result with a resource
 * string.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class DatabaseRequest : WidgetBase
    {
        public string Response { get; set; }
        public DatabaseRequest() : this(-1) { }

        public DatabaseRequest(int ID)
        {
            this.ID = ID;
            Version = "0.0.2";
            Author = "QuataRo";
            Name = Resource.DatabaseRequestName;
            Title = Name;
            Description = Resource.DatabaseRequestDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new DatabaseRequestConfiguration()
            {
                Request = "SELECT COUNT(*) FROM Abonents",
                OutputStrFormat = Resource.TotalAbonents
            };
        }


        public override string GetUID()
        {
            return "{6A5D8777-65F0-4E69-A26F-E503454C795F}";
        }

        public override void Update()
        {
            var configuration = Configuration as DatabaseRequestConfiguration;

            try
            {
                // The command gets its own connection built from the connection string, which is
                // why Open is called explicitly before the command runs.
                using (SqlConnection connection = new SqlConnection(TariscopeSettings.Connection.ConnectionString))
                {
                    connection.Open();

                    SqlCommand command = new SqlCommand(configuration.Request, connection);
                    SqlDataReader reader = command.ExecuteReader();

                    // Only column 0 of the first row is used; when there are no rows, Response
                    // keeps its previous value.
                    if (reader.HasRows && reader.Read())
                        Response = string.Format(configuration.OutputStrFormat, reader.GetValue(0));

                    reader.Close();
                }
            }
            catch (Exception ex)
            {
                // Any exception, from opening the connection through formatting, puts its message
                // in Response instead of propagating out of Update.
                Response = ex.Message;
            }
        }
    }
}
