/*
 * Copies one call record's type, cost and seconds from the current SqlDataReader row into floats.
 * A missing column makes the name indexer throw, and a NULL makes Convert.ToSingle throw.
 */
using Microsoft.Data.SqlClient;
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses
{
    public class CallsPredictionResponse
    {
        public float CallType { get; set; }
        public float Cost { get; set; }
        public float Seconds { get; set; }

        private CallsPredictionResponse() { }

        public CallsPredictionResponse(SqlDataReader reader)
        {
            CallType = Convert.ToSingle(reader["CallType"]);
            Cost = Convert.ToSingle(reader["Cost"]);
            Seconds = Convert.ToSingle(reader["Seconds"]);
        }
    }
}
