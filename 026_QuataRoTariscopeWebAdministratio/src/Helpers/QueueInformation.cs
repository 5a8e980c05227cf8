/*
 * Records a number and a queue number with a timestamp as one row in the TCXQueueInformation
 * table, through a connection the caller supplies. Objects come only from Instance, and each
 * Insert call runs one insert command on that connection. The statement gives no column list, so
 * the values must follow the table's column order.
 */
using System;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.TCX.Helpers
{
    public class QueueInformation
    {
        private const string INSERT_REC = "insert TCXQueueInformation values (@DN, @QueueNumber, @DT)";
        private readonly SqlConnection cn;

        /// <summary>
        /// Private, so Instance is the only way to build one.
        /// </summary>
        QueueInformation(SqlConnection cn)
        {
            this.cn = cn;
        }

        public static QueueInformation Instance(SqlConnection cn)
        {
            return new QueueInformation(cn);

        }

        public bool Insert(string DN, string QueueNumber, DateTime DT)
        {


            using (var command = MSSQL.NewQuery(cn, INSERT_REC, 30))
            {
                // A null DN or QueueNumber is stored as an empty string.
                command.Parameters.AddWithValue("@DN", (object)DN ?? string.Empty);
                command.Parameters.AddWithValue("@QueueNumber", (object)QueueNumber ?? string.Empty);
                // The timestamp is sent as text: an eight-digit date, a space, then 24-hour time
                // with seconds.
                command.Parameters.AddWithValue("@DT", DT.ToString("yyyyMMdd HH:mm:ss"));

               // ExecuteNonQuery returns the number of affected rows, so this
               // returns true when the row was stored.
               return command.ExecuteNonQuery() > 0 ? true : false;


            }






        }
    }
}
