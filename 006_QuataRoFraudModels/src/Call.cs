/*
 * Carries one call record read from a SqlDataReader row: PBX and abonent ids, call time, the
 * dialled number split into prefix and code parts, and duration in seconds.
 */
using System;
using Microsoft.Data.SqlClient;

namespace QuataRo.Fraud.Models
{
    public class Call
    {
        public int PBXID { get; set; }
        public int AbonentID { get; set; }

        public DateTime CallDateTime { get; set; }
        public string LongDistancePrefix { get; set; }
        public string InternationalCode { get; set; }
        public string CountryCode { get; set; }
        public string AreaCode { get; set; }
        public string Destination { get; set; }

        public int DurationSeconds { get; set; }

        /// <summary>
        /// The constructor is private, so code outside this class can only build a Call from a
        /// reader row.
        /// </summary>
        private Call() { }

        /// <summary>
        /// The reader must be on a current row, and a NULL in any string column throws rather than
        /// yielding null.
        /// </summary>
        public Call(SqlDataReader rs)
        {
            PBXID = (int)rs["PBXID"];
            AbonentID = (int)rs["AbonentID"];
            CallDateTime = (DateTime)rs["CallDateTime"];
            LongDistancePrefix = (string)rs["LongDistancePrefix"];
            InternationalCode = (string)rs["InternationalCode"];
            CountryCode = (string)rs["CountryCode"];
            AreaCode = (string)rs["AreaCode"];
            Destination = (string)rs["Destination"];
            DurationSeconds = (int)rs["DurationSeconds"];
        }

    }
}
