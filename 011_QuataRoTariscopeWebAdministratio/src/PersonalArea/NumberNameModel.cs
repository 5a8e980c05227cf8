/*
 * ID, extension and name of one entry, built empty or from the current SqlDataReader row.
 */
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class NumberNameModel
    {
        public int ID { get; set; }

        public string? Extension { get; set; }

        public string? Name { get; set; }

        public NumberNameModel() { }

        /// <summary>
        /// 0: id
        /// 2: extension
        /// 3: name
        /// </summary>
        public NumberNameModel(SqlDataReader rs)
        {
            // Column 1 is not read; a database NULL in column 2 or 3 makes GetString throw.
            ID = rs.GetInt32(0);
            Extension = rs.GetString(2);
            Name = rs.GetString(3);
        }
    }
}
