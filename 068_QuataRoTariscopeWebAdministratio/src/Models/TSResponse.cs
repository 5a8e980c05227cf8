using Microsoft.Data.SqlClient;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Models
{
    public class TSResponse
    {
        public long ID { get; set; }
        public string Terminator { get; set; }

        public TSResponse() { }

        /// <summary>
        /// Expects column 0 as a 64-bit ID and column 1 as a string, as GET_CALL_CHAIN returns
        /// them; a null terminator reads as empty.
        /// </summary>
        public TSResponse(SqlDataReader rs) { 
            ID = rs.GetInt64(0);
            Terminator = rs.IsDBNull(1) ? string.Empty : rs.GetString(1);
        }
    }
}
