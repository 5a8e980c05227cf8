/*
 * Holds per-abonent, per-destination call statistics, either set through properties or read
 * directly from a SqlDataReader row whose column names match the properties.
 */
using Microsoft.Data.SqlClient;

namespace QuataRo.Fraud.Models
{
    [System.Diagnostics.DebuggerDisplay("DID = {DestinationIdentity} Count = {Count} MaxDuration = {MaxDuration}")]
    public class AnalyticData
    {
        public long ID { get; set; }
        public int AbonentId { get; set; }
        public int DestinationIdentity { get; set; }
        public int Count { get; set; }
        public int CurrentCount { get; set; }
        public long MaxDuration { get; set; }

        public AnalyticData()
        {
        }

        /// <summary>
        /// Each column is unboxed with a direct cast, so a DBNull or a different SQL type throws
        /// InvalidCastException; ID and MaxDuration must come back as bigint, and the other columns
        /// as int.
        /// </summary>
        public AnalyticData(SqlDataReader rs)
        {
            ID = (long)rs["ID"];
            AbonentId = (int)rs["AbonentId"];
            DestinationIdentity = (int)rs["DestinationIdentity"];
            Count = (int)rs["Count"];
            CurrentCount = (int)rs["CurrentCount"];
            MaxDuration = (long)rs["MaxDuration"];
        }
    }
}
