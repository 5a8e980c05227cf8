/*
 * Loads every TarifModifiers row of one tariff as TariffModifiers objects. GetTariffModifiersList
 * binds the tariff id, reads the columns by position and logs and rethrows any failure. An id with
 * no rows gives an empty list.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class TariffModifiers
    {
        public int ID { get; set; }
        public int TarifID { get; set; }
        public byte DayType { get; set; }
        public byte TimeFrom { get; set; }
        public byte TimeTo { get; set; }
        public decimal Tarif { get; set; }
        public decimal MinimumCost { get; set; }
        /// <summary>
        /// ID is not set here, but like the other numbers it starts at 0.
        /// </summary>
        public TariffModifiers()
        {
            TarifID = 0;
            DayType = 0;
            TimeFrom = 0;
            TimeTo = 0;
            Tarif = 0;
            MinimumCost = 0;
        }
        public List<TariffModifiers> GetTariffModifiersList(int tariffId)
        {
            List<TariffModifiers> modifiers = new();
            TariffModifiers modifier = new();
            // The getters below read by ordinal, so this column order must match indexes 0 to 6.
            // Reordering the SELECT alone would assign wrong values or throw.
            string query = "SELECT ID, TarifID, DayType, TimeFrom, TimeTo, Tarif, MinimumCost\r\n                             FROM TarifModifiers\r\n                             WHERE TarifID = @tariffId";
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    SqlCommand command = MSSQL.NewQuery(connection, query);
                    command.Parameters.AddWithValue("@tariffId", tariffId);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // A new instance is made at the top of each pass, so the one created
                            // before the loop is never added.
                            modifier = new TariffModifiers();
                            modifier.ID = reader.GetInt32(0);
                            modifier.TarifID = reader.GetInt32(1);
                            // GetByte needs tinyint columns, GetInt32 needs int and GetDecimal
                            // needs decimal. A NULL in any of them throws.
                            modifier.DayType = reader.GetByte(2);
                            modifier.TimeFrom = reader.GetByte(3);
                            modifier.TimeTo = reader.GetByte(4);
                            modifier.Tarif = reader.GetDecimal(5);
                            modifier.MinimumCost = reader.GetDecimal(6);
                            modifiers.Add(modifier);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("The next error occurred when it was received data from TarifModifiers: " + ex);
                throw;
            }

            return modifiers;
        }
    }
}
