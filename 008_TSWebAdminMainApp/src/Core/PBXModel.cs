/*
 * Reads one PBXs row by position: ID from column 0 as an int and CountryCode from column 1 as a
 * string.
 */
using System.Data.SqlClient;

namespace TSWebAdmin.MainApp.Core
{
    //----------------------------------------------------------------------------------------
    // Класс модели объекта PBX.
    //----------------------------------------------------------------------------------------
    public class PBXModel
    {
        public int ID { get; set; }
        public string CountryCode { get; set; }

        public PBXModel(SqlDataReader rs)
        {
            ID = rs.GetInt32(0);
            CountryCode = rs.GetString(1);
        }
    }
}
