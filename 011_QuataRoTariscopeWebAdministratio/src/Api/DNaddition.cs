using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// After CreateDN, id holds the ID read back, or stays 0 if the insert failed.
    /// </summary>
    public class DNaddition
    {
        public int id;
        public int subscriberid;
        public int pbxid;
        public string dn;

        public DNaddition()
        {
            id = 0;
            subscriberid = 0;
            pbxid = 0;
            dn = string.Empty;
        }
        /// <summary>
        /// Errors are swallowed, so the caller only knows of a failure when id is still 0. The
        /// fields are set before the insert, so they hold the input even on failure.
        /// </summary>
        public DNaddition CreateDN(int SubscriberId, string DN, string description, string fromdate, int pbxid)
        {
            subscriberid = SubscriberId;
            this.pbxid = pbxid;
            dn = DN;
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    SqlCommand CreateQuery = new SqlCommand("INSERT INTO DNs (AbonentID, DN, Description, FromDate, PBXID) VALUES (@SubscriberId, @DN, @description, @fromdate, @pbxid)", connection);
                    CreateQuery.Parameters.AddWithValue("SubscriberId", SubscriberId);
                    CreateQuery.Parameters.AddWithValue("@DN", DN);
                    CreateQuery.Parameters.AddWithValue("@description", description);
                    CreateQuery.Parameters.AddWithValue("@fromdate", fromdate);
                    CreateQuery.Parameters.AddWithValue("@pbxid", pbxid);
                    CreateQuery.ExecuteNonQuery();
                    // Takes the highest ID in DNs rather than the identity of this insert. A
                    // concurrent insert can make this return another row's ID.
                    using (SqlDataReader reader = new SqlCommand("SELECT TOP(1) ID FROM DNs ORDER BY ID DESC", connection).ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            id = (int)reader["ID"];
                        }
                    }
                }
            }
            catch
            {
            }
            return this;
        }
    }
}
