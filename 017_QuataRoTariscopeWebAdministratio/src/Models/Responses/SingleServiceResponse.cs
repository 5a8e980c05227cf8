/*
 * Wraps the SingleSum column of the reader's current row as a float; from outside, only the reader
 * constructor can create it.
 */
using Microsoft.Data.SqlClient;
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses
{
    public class SingleServiceResponse
    {
        public float SingleSum { get; set; }

        private SingleServiceResponse() { }

        public SingleServiceResponse(SqlDataReader reader)
        {
            SingleSum = Convert.ToSingle(reader["SingleSum"]);
        }
    }
}
