/*
 * Wraps the Numbers column of the reader's current row as a float; Convert.ToSingle throws if the
 * column holds a database NULL.
 */
using Microsoft.Data.SqlClient;
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses
{
    public class ActiveNumbersResponse
    {
        public float Numbers { get; set; }

        private ActiveNumbersResponse() { }

        public ActiveNumbersResponse(SqlDataReader reader)
        {
            Numbers = Convert.ToSingle(reader["Numbers"]);
        }
    }
}
