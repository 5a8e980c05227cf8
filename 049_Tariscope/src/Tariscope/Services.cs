/*
 * Keeps an in-memory cache of service rows, read through the ab_collector_load_services stored
 * procedure, and resolves a service name to its ID. LoadServicesFromTariscope replaces the whole
 * cache. GetServiceID searches the cache for the name with period -3 and, when nothing matches,
 * creates the service in the database and appends it, so later lookups of that name hit the cache.
 * Both methods take an already open connection and guard the shared list with a lock on the list
 * itself.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using System.Data;

namespace Tariscope
{
    /// <summary>
    /// класс описывает данные одного объекта услуги (таблица ab_tariscope_services) тератической базы
    /// </summary>
    public class ServiceRecord
    {
        public int ID
        {
            get { return id; }
        }
        public string Name
        {
            get { return name; }
        }
        public int CurrencyID
        {
            get { return currencyID; }
        }
        public int Period
        {
            get { return period; }
        }
        public bool MultiplyDNs
        {
            get { return multiplyDNs; }
        }
        public int TarifID
        {
            get { return tarifID; }
        }

        /// <summary>
        /// Values are stored as given; Period -3 is the only value GetServiceID searches for.
        /// </summary>
        public ServiceRecord(int Id, string servName, int currId, int servPeriod, bool multiplyDNS, int tarId)
        {
            this.id = Id;
            this.name = servName;
            this.currencyID = currId;
            this.period = servPeriod;
            this.multiplyDNs = multiplyDNS;
            this.tarifID = tarId;
        }
        #region private
        private int id;
        private string name;
        private int currencyID;
        private int period;
        private bool multiplyDNs;
        private int tarifID;
        #endregion
    }

    /// <summary>
    /// класс описывает таблицу услуг
    /// </summary>
    public class ServicesTable
    {
        /// <summary>
        /// Returns 0 after reading every row and 1 on any exception. The list is cleared first, so
        /// a failure partway leaves only the rows read before it. Columns are read by position 0 to
        /// 5 in constructor order, so a NULL in any of them throws and ends the load with 1.
        /// </summary>
        public int LoadServicesFromTariscope(SqlConnection sqlConnection)
        {
            string commandText = "ab_collector_load_services";

            lock (lsServices)
            {
                try
                {
                    lsServices.Clear();

                    SqlCommand command = new SqlCommand(commandText, sqlConnection);
                    command.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader result = command.ExecuteReader())
                    {
                        while (result.Read())
                        {
                            lsServices.Add(new ServiceRecord(result.GetInt32(0),
                                                                result.GetString(1),
                                                                result.GetInt32(2),
                                                                result.GetInt32(3),
                                                                result.GetBoolean(4),
                                                                result.GetInt32(5)));
                        }
                    }

                    return 0;
                }
                catch
                {
                    return 1;
                }
            }
        }

        /// <summary>
        /// Returns the ID of the first cached service whose name matches exactly (ordinal,
        /// case-sensitive) and whose period is -3. Otherwise it returns the procedure's return
        /// value for a newly inserted service, or -1 if the insert throws, in which case the
        /// exception is logged.
        /// </summary>
        public int GetServiceID(string serviceName, SqlConnection sqlConnection)
        {
            int service_id = -1;

            lock (lsServices)
            foreach (ServiceRecord item in lsServices)
            {
                if ( item.Name == serviceName )
                {
                    if ( item.Period == -3 )
                    {
                        service_id = item.ID;
                        break;
                    }
                }
            }

            if (service_id == -1)
            {
                // add service object
                try
                {
                    SqlCommand command = new SqlCommand("ab_mc_serviceadd", sqlConnection);
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@name", SqlDbType.VarChar, 150));
                    command.Parameters["@name"].Value = serviceName;
                    command.Parameters.Add(new SqlParameter("@period", SqlDbType.Int));
                    command.Parameters["@period"].Value = -3; // -3 = Tariscope
                    command.Parameters.Add(new SqlParameter("@ret", SqlDbType.Int));
                    command.Parameters["@ret"].Direction = ParameterDirection.ReturnValue;

                    command.ExecuteNonQuery();

                    // @ret receives the procedure's return value, taken as the new service ID. The
                    // row is then cached with currency 1, period -3, MultiplyDNs false and tariff
                    // 0, so the next lookup of this name finds it without a database call.
                    service_id = Convert.ToInt32(command.Parameters["@ret"].Value);

                    //addServices
                    lock (lsServices)
                    lsServices.Add(new ServiceRecord(service_id, serviceName, 1, -3, false, 0));
                }
                catch ( Exception err )
                {
                    Logger.Exception("GetServiceID()", err);
                }
            }

            return service_id;
        }

        /// <summary>
        /// The shared cache, also used as the lock object; it holds the procedure's rows in read
        /// order, followed by any services appended since.
        /// </summary>
        private List<ServiceRecord> lsServices = new List<ServiceRecord>();
    }
}
