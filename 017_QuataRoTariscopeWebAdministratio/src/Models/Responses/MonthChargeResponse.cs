/*
 * Copies a month's payment, debt, end debt and charge from the current SqlDataReader row into
 * floats, looking each column up by name.
 */
using Microsoft.Data.SqlClient;
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses
{
    public class MonthChargeResponse
    {
        public float Payment { get; set; }

        public float Debt { get; set; }

        public float EndDebt { get; set; }

        public float MonthCharge { get; set; }

        private MonthChargeResponse() { }

        public MonthChargeResponse(SqlDataReader reader)
        {
            // The reader must already be positioned on a row, and a NULL in any of the four
            // columns makes Convert.ToSingle throw.
            Payment = Convert.ToSingle(reader["Payment"]);
            Debt = Convert.ToSingle(reader["Debt"]);
            EndDebt = Convert.ToSingle(reader["EndDebt"]);
            MonthCharge = Convert.ToSingle(reader["MonthCharge"]);
        }
    }
}
