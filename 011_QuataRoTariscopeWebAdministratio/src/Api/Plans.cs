/*
 * Lists rate plans from the Planes table as Plans objects. GetPlanList runs one fixed query,
 * copies each row into a new instance and logs and rethrows any failure.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Plans
    {
        public int id { get; set; }
        public string name { get; set; }
        public string description { get; set; }
        public string attributes { get; set; }
        public List<Plans> GetPlanList()
        {
            Plans plan = new();
            List<Plans> planlist = new();
            // Only plans whose names are longer than one character are listed, ordered by ID. A
            // NULL Description or Attribute throws on the cast; the error is logged and rethrown.
            string query = "SELECT ID, Name, Description, Attribute FROM Planes WHERE LEN(Name) > 1 ORDER BY ID";
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    using (SqlDataReader reader = MSSQL.NewQuery(connection, query).ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // LEN of a NULL Name is NULL, so the filter already drops rows without
                            // a name. ID must be an int column for this cast.
                            plan.id = (int)reader["ID"];
                            plan.name = (string)reader["Name"];
                            plan.description = (string)reader["Description"];
                            plan.attributes = (string)reader["Attribute"];
                            // The instance is replaced after each add. Without that, every entry
                            // would point to the last row read.
                            planlist.Add(plan);
                            plan = new Plans();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("The next error occurred: "+ex);
                throw;
            }

            return planlist;
        }
    }
}
