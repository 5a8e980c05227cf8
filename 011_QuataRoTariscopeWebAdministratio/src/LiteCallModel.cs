/*
 * A minimal call record: two numbers and a duration in seconds.
 */
using Microsoft.Data.SqlClient;
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class LiteCallModel
    {
        public string NumberA { get; set; }
        public string NumberB { get; set; }
        public int DurationSeconds { get; set; }

        public LiteCallModel()
        {

        }
        /// <summary>
        /// Reads the reader's current row by column name. A DBNull or a value of another type in
        /// any of these columns makes its cast throw.
        /// </summary>
        public LiteCallModel(SqlDataReader rs)
        {
            NumberA = (string)rs["NumberA"];
            NumberB = (string)rs["NumberB"];
            DurationSeconds = (int)rs["DurationSeconds"];
        }
    }
}
