/*
 * Lists call providers from the CallProvider table as Providers objects, one new instance per row.
 * There is no catch, so database and cast errors reach the caller unlogged.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Providers
    {
        public int id { get; set; }
        public int incomingProviderID { get; set; }
        public int outgoingProviderID { get; set; }
        public string name { get; set; }
        public string description { get; set; }
        public List<Providers> GetProvidersList()
        {
            Providers provider = new();
            List<Providers> providerlist = new();
            // Rows with ID 65 or lower are excluded. With no ORDER BY, the row order is whatever
            // the server returns.
            string query = "SELECT ID, IncomingProviderID, OutgoingProviderID, Name, Description FROM CallProvider WHERE ID > 65";
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlDataReader reader = MSSQL.NewQuery(connection, query).ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // All three ID columns must be non-null ints, and Name and Description
                        // must be non-null strings, or a cast throws.
                        provider.id = (int)reader["ID"];
                        provider.incomingProviderID = (int)reader["IncomingProviderID"];
                        provider.outgoingProviderID = (int)reader["OutgoingProviderID"];
                        provider.name = (string)reader["Name"];
                        provider.description = (string)reader["Description"];
                        providerlist.Add(provider);
                        provider = new Providers();
                    }
                    return providerlist;
                }
            }
        }

    }
}
