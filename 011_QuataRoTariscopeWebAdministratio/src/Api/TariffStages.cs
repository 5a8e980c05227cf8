/*
 * Holds one stage row of a tariff and loads all stage rows for a tariff setting from the
 * TarifStages table. GetTariffStagesList opens a connection from TariscopeSettings, runs a
 * parameterized query and maps each row to a new object. Tariffs calls it once per tariff row and
 * passes that row's setting ID.
 */
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class TariffStages
    {
        public int ID { get; set; }
        public int TariffID { get; set; }
        public long MaxAmount { get; set; }
        public double ScaleFactor { get; set; }
        public TariffStages()
        {
            TariffID = 0;
            MaxAmount = 0;
            ScaleFactor = 0;
        }
        /// <summary>
        /// Returns stages for the given TarifID, or an empty list on no rows. Errors are logged and
        /// rethrown.
        /// </summary>
        public List<TariffStages> GetTariffStagesList(int tariffId)
        {
            var list = new List<TariffStages>();
            // This first instance is replaced on the first row and is never added, so a query with
            // no rows still returns an empty list.
            TariffStages stages = new TariffStages();
            string sqlCommand = @"SELECT ID, TarifID, MaxAmount, ScaleFactor
                             FROM TarifStages
                             WHERE TarifID = @tariffId";
            try
            {
                using (var conn = TariscopeSettings.Connection.GetConnection())
                {
                    var com = MSSQL.NewQuery(conn, sqlCommand);
                    // The tariff ID is bound as a parameter rather than written into the SQL text.
                    com.Parameters.AddWithValue("@tariffId", tariffId);

                    // The using declaration disposes the reader at the end of the connection
                    // block, before the connection itself.
                    using var reader = com.ExecuteReader();
                    while (reader.Read())
                    {
                        // Each row needs its own object; reusing one instance would make every
                        // list entry point to the last row.
                        stages = new TariffStages();
                        stages.ID = (int)reader["ID"];
                        stages.TariffID = (int)reader["TarifID"];
                        // Direct unboxing casts need exact column types: bigint for MaxAmount and
                        // float for ScaleFactor. A NULL or another type throws
                        // InvalidCastException, which the catch logs and rethrows.
                        stages.MaxAmount = (long)reader["MaxAmount"];
                        stages.ScaleFactor = (double)reader["ScaleFactor"];
                        list.Add(stages);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("The next error occurred when it was received data from TarifStages: " + ex);
                throw;
            }
            return list;
        }
    }
}
