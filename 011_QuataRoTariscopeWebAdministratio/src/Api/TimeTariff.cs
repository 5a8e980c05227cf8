/*
 * Represents a time-of-day tariff entry and loads all such entries for one tariff from the
 * TarifModifiers table. GetTimeTariff opens a connection from TariscopeSettings, runs a
 * parameterized SELECT and maps each row into a TimeTariff. Day type and the time bounds are
 * narrowed to Int16 on the way in.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class TimeTariff
    {
        public int id { get; set; }
        public int tariffid { get; set; }
        public int daytype { get; set; }
        public short timefrom { get; set; }
        public short timeto { get; set; }
        public decimal tariff { get; set; }
        public decimal minimumcost { get; set; }

        /// <summary>
        /// Rows are matched on TarifID = id. Errors are logged and rethrown.
        /// </summary>
        public List<TimeTariff> GetTimeTariff(int id)
        {
            // The first row fills this instance. A new one is created after each add, so the list
            // entries stay distinct.
            TimeTariff timeTariff = new TimeTariff();
            var list = new List<TimeTariff>();
            string sqlCommand = @"SELECT TarifID, DayType, TimeFrom, TimeTo, Tarif, MinimumCost
                            FROM TarifModifiers WHERE TarifID = @tariffId";
            try
            {
                using (var conn = TariscopeSettings.Connection.GetConnection())
                {
                    var com = MSSQL.NewQuery(conn, sqlCommand);
                    // The tariff ID is bound as a parameter rather than written into the SQL text.
                    com.Parameters.AddWithValue("@tariffId", id);

                    using var reader = com.ExecuteReader();
                    while (reader.Read())
                    {
                        // The id field receives the tariff ID argument, not a per-row key, so
                        // every entry returned by one call has the same id.
                        timeTariff.id = id;
                        timeTariff.tariff = (decimal)reader["Tarif"];
                        // Convert.ToInt16 accepts only -32768..32767, and a larger value throws
                        // into the catch below. The result then widens back to int for daytype.
                        timeTariff.daytype = Convert.ToInt16(reader["DayType"]);
                        // timefrom and timeto are declared short, so the Int16 results fit them
                        // with no further conversion.
                        timeTariff.timefrom = Convert.ToInt16(reader["TimeFrom"]);
                        timeTariff.timeto = Convert.ToInt16(reader["TimeTo"]);
                        timeTariff.minimumcost = (decimal)reader["MinimumCost"];
                        list.Add(timeTariff);
                        timeTariff = new TimeTariff();
                    }
                }
            }
            catch(Exception ex)
            {
                Logger.Error("The next error occurred: " + ex);
                throw;
            }
            return list;
        }
    }
}
