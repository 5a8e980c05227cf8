/*
 * Copies a service row's period, count, service cost and amount from the current SqlDataReader row
 * into floats.
 */
using Microsoft.Data.SqlClient;
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses
{
    public class ServicesResponse
    {
        public float Period { get; set; }
        public float Count { get; set; }
        public float Amount { get; set; }
        public float ServiceCost { get; set; }

        private ServicesResponse() { }

        public ServicesResponse(SqlDataReader reader)
        {
            // Each column is looked up by name, so the order of these reads does not matter; a
            // missing or NULL column throws.
            Period = Convert.ToSingle(reader["Period"]);
            Count = Convert.ToSingle(reader["Count"]);
            ServiceCost = Convert.ToSingle(reader["ServiceCost"]);
            Amount = Convert.ToSingle(reader["Amount"]);
        }
    }
}
