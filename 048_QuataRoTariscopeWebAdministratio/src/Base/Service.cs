/*
 * Reads services from the Services table. GetServiceNameID lists the services whose Period is 0,
 * ordered by name. GetAbonentServiceID finds the AbonentServices row that links one abonent to one
 * service, returning 0 when there is none or the query fails.
 */
using System.Data.Common;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers.Base
{
    public class Service
    {
        #region Properties
        public int ID { get; set; }

        public string Name { get; set; }
        #endregion

        #region Ctors

        public Service()
        {
            this.ID = 0;
            this.Name = "";
        }
        #endregion

        public System.Collections.Generic.List<Service> GetServiceNameID()
        {
            Service serv = new Service();
            System.Collections.Generic.List<Service> servList = new System.Collections.Generic.List<Service>();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
	        {
		        using (SqlDataReader reader = MSSQL.NewQuery(connection,
			               "SELECT ID, Name FROM Services WHERE Period = 0 ORDER BY Name ASC",
			               30).ExecuteReader())
		        {
			        while (reader.Read())
			        {
				        serv.ID = (int) reader["ID"];
				        // A NULL name leaves Name as an empty string. A new Service is created
				        // after each row, so list entries are distinct.
				        if (!reader.GetValue(1).Equals(System.DBNull.Value))
					        serv.Name = (string) reader["Name"];
				        servList.Add(serv);
				        serv = new Service();
			        }
		        }
	        }

            return servList;
        }

        public int GetAbonentServiceID(int serviceID, int AbonentID)
        {
            int abServ = 0;
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    // Both IDs are integers written into the query text as quoted literals. For
                    // example, AbonentID 7 and service 3 give AbonentID = '7' AND ServiceID = '3'.
                    using (SqlDataReader reader = MSSQL.NewQuery(connection,
                               "SELECT ID FROM AbonentServices WHERE AbonentID = '" + AbonentID.ToString() +
                               "' AND ServiceID = '"
                               + serviceID.ToString() + "'", 30)
                               .ExecuteReader())
                    {
                        // If several rows match, the ID from the last row read wins.
                        while (reader.Read())
                            abServ = (int)reader["ID"];
                    }
                }
            }
            catch (System.Exception ex)
            {
	            // Failures are logged and not rethrown, so 0 stands both for a missing link and
	            // for an error.
	            Logger.Error(string.Format("An error has occurred during getting AbonenetServiceID {0}", ex));
            }

            return abServ;
        }
    }
}
