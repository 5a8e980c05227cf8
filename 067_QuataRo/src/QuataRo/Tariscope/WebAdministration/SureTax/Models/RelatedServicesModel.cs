/*
 * Holds one viSTLinks row, built either empty or from the current row of an open SqlDataReader.
 */
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.SureTax.Models
{
    /// <summary>
    /// One row of viSTLinks: a local service and the tax service code linked to it.
    /// </summary>
    public class RelatedServicesModel
    {
        public string TSID { get; set; }
        public string TSName { get; set; }
        public string STID { get; set; }
        public string SureTaxServiceKey { get; set; }
        public string SureTaxServiceDescription { get; set; }

        public RelatedServicesModel()
        {
        }

        /// <summary>
        /// Reads each column by name and converts it with ToString, so a DBNull column becomes an
        /// empty string, not null. The reader must already be positioned on a row.
        /// </summary>
        public RelatedServicesModel(SqlDataReader reader)
        {
            TSID = reader["TSID"].ToString();
            TSName = reader["TSName"].ToString();
            STID = reader["STID"].ToString();
            SureTaxServiceKey = reader["SureTaxServiceKey"].ToString();
            SureTaxServiceDescription = reader["SureTaxServiceDescription"].ToString();
        }
    }
}
