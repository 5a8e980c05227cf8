using System;
using System.Data.SqlClient;

namespace TSWebAdmin.MainApp.Core
{
    //----------------------------------------------------------------------------------------
    // Model of one telephone code read from the old Telephones tables.
    //----------------------------------------------------------------------------------------
    public class CodeModel
    {
        public int OldID { get; set; }
        public int NewID { get; set; } = -1;
        public string Code { get; set; }
        public string Name { get; set; }
        public DateTime FromDate { get; set; }
        public DateTime ToDate { get; set; }

        /// <summary>
        /// Column order must match GET_CODE: Code, FromDate, ToDate, Description.
        /// </summary>
        public CodeModel(SqlDataReader rs)
        {
            Code = rs.GetString(0);
            FromDate = rs.GetDateTime(1);
            ToDate = rs.GetDateTime(2);
            Name = rs.GetString(3);
        }
    }
}
