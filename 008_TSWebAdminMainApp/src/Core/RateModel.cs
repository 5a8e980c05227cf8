/*
 * Holds one tariff link read by column position in the order of GET_TARIF: tariff, call type,
 * category and provider ids. The engine sets CodeID to the old telephone id.
 */
using System.Data.SqlClient;

namespace TSWebAdmin.MainApp.Core
{
    //----------------------------------------------------------------------------------------
    // Класс модели объекта тариф.
    //----------------------------------------------------------------------------------------
    public class RateModel
    {
        /// <summary>
        /// Set by GetRate after construction, not read from the row.
        /// </summary>
        public int CodeID { get; set; }
        public int TarifID { get; set; }
        public int CallType { get; set; }
        public int CategoryID { get; set; }
        public int ProviderID { get; set; }

        public RateModel(SqlDataReader rs)
        {
            TarifID = rs.GetInt32(0);
            CallType = rs.GetInt32(1);
            CategoryID = rs.GetInt32(2);
            ProviderID = rs.GetInt32(3);
        }
    }
}
