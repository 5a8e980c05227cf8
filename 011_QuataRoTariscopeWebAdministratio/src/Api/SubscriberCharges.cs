/*
 * Loads one subscriber's AccountHistory rows whose RecDate lies in a range, oldest first, as
 * Charge objects. GetCharges binds the range and id, copies each row into a new Charge and lets
 * any error reach the caller unlogged.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Shared.Extensions;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class SubscriberCharges
    {
        public List<Charge> GetCharges(int id, string fromdate, string todate)
        {
            List<Charge> chargelist = new();
            Charge charge = new();
            // Both ends of the RecDate range are inclusive. Null dates are bound as empty strings
            // and converted by the server.
            string query = "SELECT ID, AbonentID, RecDate, FromDate, ToDate, Description, Charge, ServiceUsedAmount FROM AccountHistory WHERE RecDate >= @fromdate AND RecDate <= @todate AND AbonentID = @id ORDER BY RecDate";
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                SqlCommand command = MSSQL.NewQuery(connection, query);
                command.Parameters.AddWithValue("@fromdate", fromdate ?? string.Empty);
                command.Parameters.AddWithValue("@todate", todate ?? string.Empty);
                command.Parameters.AddWithValue("@id", id);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        charge.id = (int)reader["ID"];
                        charge.subscriberid = (int)reader["AbonentID"];
                        charge.recdate = (DateTime)reader["RecDate"];
                        charge.fromdate = (DateTime)reader["FromDate"];
                        charge.todate = (DateTime)reader["ToDate"];
                        charge.servicename = (string)reader["Description"];
                        // ServiceUsedAmount must be a bigint-sized column to unbox as long. A NULL
                        // in any column read here throws.
                        charge.numberofservices = (long)reader["ServiceUsedAmount"];
                        charge.charge = (decimal)reader["Charge"];
                        chargelist.Add(charge);
                        // A new Charge is created after each add, so entries stay distinct.
                        charge = new Charge();
                    }
                    return chargelist;
                }
            }
        }
    }

    /// <summary>
    /// Holds one AccountHistory row, with the Description column in servicename and
    /// ServiceUsedAmount in numberofservices.
    /// </summary>
    public class Charge
    {
        public int id;
        public int subscriberid;
        public DateTime recdate;
        public DateTime fromdate;
        public DateTime todate;
        public string servicename;
        public decimal charge;
        public long numberofservices;
    }
}
