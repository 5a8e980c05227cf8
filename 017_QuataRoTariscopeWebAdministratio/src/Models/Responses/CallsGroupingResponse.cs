/*
 * Copies one call record's direction, cost and duration from the reader's current row into floats;
 * GroupingInputData.SetCalls then uses the direction and cost to update its totals.
 */
using Microsoft.Data.SqlClient;
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses
{
    public class CallsGroupingResponse
    {
        public float CallDirection { get; set; }

        public float Cost { get; set; }

        public float Seconds { get; set; }

        private CallsGroupingResponse() { }

        public CallsGroupingResponse(SqlDataReader reader)
        {
            CallDirection = Convert.ToSingle(reader["CallDirection"]);
            Cost = Convert.ToSingle(reader["Cost"]);
            Seconds = Convert.ToSingle(reader["Seconds"]);
        }
    }
}
