/*
 * Caches subscriber-service links in memory, keyed by subscriber ID with a list of records per
 * subscriber. LoadAbonentServicesFromTariscope clears the cache and refills it from a stored
 * procedure. GetAbonentServiceID looks up a record by service and number ID. When none exists, it
 * creates one in the database through another stored procedure and adds a copy to the cache.
 * DeleteByServiceID removes entries from the cache only. All three methods lock on the sorted list
 * itself, so that object must stay the same instance and only be cleared.
 */
#region using

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

#endregion

namespace Tariscope
{
    public class AbonentServicesTable
    {
        #region [ PrivateFields ]

        /// <summary>
        /// Subscriber ID to that subscriber's records, in the order they were loaded or added.
        /// </summary>
        private SortedList<int, List<AbonentServicesRecord>> slAbonentServices =
            new SortedList<int, List<AbonentServicesRecord>>();

        #endregion

        #region [ methods ]

        /// <summary>
        ///     Загрузка соответствий
        /// </summary>
        public int LoadAbonentServicesFromTariscope(SqlConnection sqlConnection)
        {
            int tempIDAbonent = -1;
            int tempDNID = -1;
            DateTime tempFromDate;
            DateTime tempToDate;
            List<AbonentServicesRecord> tempListAbonentServicesRecord = null;
            string sqlCommand = "ab_collector_load_abonentservices";
            int result = 0;
            // The reload runs under the same lock as DeleteByServiceID, so a delete never sees a
            // half-cleared list. GetAbonentServiceID reads and adds under this lock as well.
            lock (slAbonentServices)
            {
                try
                {
                    // The cache is cleared before the query runs, so a failed load leaves it empty
                    // or holding only the rows read before the error.
                    slAbonentServices.Clear();
                    using (SqlDataReader rs = new SqlCommand(sqlCommand, sqlConnection)
                    {
                        CommandType = CommandType.StoredProcedure
                    }.ExecuteReader())
                    {
                        // Rows with a null in column 1, the subscriber ID, are skipped. A null in
                        // column 6 becomes DNID -1, a null in column 3 becomes DateTime.MinValue
                        // and a null in column 4 becomes DateTime.MaxValue, so a record with no
                        // dates covers every date. Column 0 is the record ID that the lookup and
                        // delete methods match on.
                        while (rs.Read())
                            if (rs[1] != DBNull.Value)
                            {
                                tempIDAbonent = rs.GetInt32(1);

                                if (!rs[6].Equals(DBNull.Value))
                                    tempDNID = rs.GetInt32(6);
                                else
                                    tempDNID = -1;
                                if (!rs[3].Equals(DBNull.Value))
                                    tempFromDate = rs.GetDateTime(3);
                                else
                                    tempFromDate = DateTime.MinValue;
                                if (!rs[4].Equals(DBNull.Value))
                                    tempToDate = rs.GetDateTime(4);
                                else
                                    tempToDate = DateTime.MaxValue;
                                // The first row for a subscriber creates its list, and later rows
                                // for that subscriber are appended to it.
                                if (slAbonentServices.TryGetValue(tempIDAbonent, out tempListAbonentServicesRecord))
                                {
                                    tempListAbonentServicesRecord.Add(new AbonentServicesRecord(rs.GetInt32(0),
                                        tempIDAbonent, rs.GetInt32(2), tempFromDate, tempToDate,
                                        rs.GetString(5), tempDNID, rs.GetDecimal(7)));
                                }
                                else
                                {
                                    tempListAbonentServicesRecord = new List<AbonentServicesRecord>();
                                    tempListAbonentServicesRecord.Add(new AbonentServicesRecord(rs.GetInt32(0),
                                        tempIDAbonent, rs.GetInt32(2), tempFromDate, tempToDate, rs.GetString(5),
                                        tempDNID, rs.GetDecimal(7)));
                                    slAbonentServices.Add(tempIDAbonent, tempListAbonentServicesRecord);
                                }
                            }

                        rs.Close();
                    }
                }
                catch
                {
                    // Any failure, including a null in columns 0, 2, 5 or 7 that the typed getters
                    // reject, ends the load with result 1; 0 means success.
                    result = 1;
                }
            }

            return result;
        }

        /// <summary>
        /// Returns the ID of the record linking the subscriber to the service and number, creating
        /// the record when it is absent. A DNID of 0 also matches cached records with DNID -1,
        /// which is how a loaded row without a number is stored. Example: subscriber 5, service 2,
        /// DNID 0 finds a record of subscriber 5 with ServiceID 2 and DNID -1.
        /// </summary>
        public int GetAbonentServiceID(int AbonentID, int ServiceID, int DNID, SqlConnection sqlConnection)
        {
            int tempAbonentServiceID = -1;
            List<AbonentServicesRecord> tempListAbServices = null;


            lock (slAbonentServices)
                if (slAbonentServices.TryGetValue(AbonentID, out tempListAbServices))
                    foreach (AbonentServicesRecord rec in tempListAbServices)
                        if (rec.ServiceID == ServiceID && (rec.DNID == DNID || (DNID == 0 && rec.DNID == -1)))
                        {
                            tempAbonentServiceID = rec.ID;
                            break;
                        }

            if (tempAbonentServiceID == -1)
            {
                //недостающая услуга для... записать в таблицу                
                //идет запись в базу и получение ID'a
                try
                {
                    SqlCommand tsqlCommand = new SqlCommand("ab_mc_abonentserviceadd", sqlConnection);
                    tsqlCommand.CommandType = CommandType.StoredProcedure;
                    tsqlCommand.Parameters.Add(new SqlParameter("@abonentid", SqlDbType.Int));
                    tsqlCommand.Parameters["@abonentid"].Value = AbonentID;
                    tsqlCommand.Parameters.Add(new SqlParameter("@serviceid", SqlDbType.Int));
                    tsqlCommand.Parameters["@serviceid"].Value = ServiceID;
                    tsqlCommand.Parameters.Add(new SqlParameter("@dnid", SqlDbType.Int));
                    // DNID 0 is sent as SQL NULL, the same case that the loader stores as -1.
                    if (DNID == 0)
                        tsqlCommand.Parameters["@dnid"].Value = DBNull.Value;
                    else
                        tsqlCommand.Parameters["@dnid"].Value = DNID;
                    tsqlCommand.Parameters.Add(new SqlParameter("@abservid", SqlDbType.Int));
                    // The new record ID is read from the procedure's return value.
                    tsqlCommand.Parameters["@abservid"].Direction = ParameterDirection.ReturnValue;
                    // The connection is opened here if needed and is left open afterwards.
                    if (sqlConnection.State != ConnectionState.Open) sqlConnection.Open();
                    tsqlCommand.ExecuteNonQuery();
                    tempAbonentServiceID = Convert.ToInt32(tsqlCommand.Parameters["@abservid"].Value);
                    //обновление локальной таблицы - абонент существует
                    lock (slAbonentServices)
                        if (slAbonentServices.TryGetValue(AbonentID, out tempListAbServices))
                            tempListAbServices.Add(new AbonentServicesRecord(tempAbonentServiceID, AbonentID,
                                ServiceID, new DateTime(1900, 1, 1, 0, 0, 0), new DateTime(3000, 1, 1, 0, 0, 0),
                                " ", DNID, decimal.One));
                        else //абонента нет - добавление нового абонента AbonentID с соответствующими настройками
                        {
                            tempListAbServices = new List<AbonentServicesRecord>();
                            tempListAbServices.Add(new AbonentServicesRecord(tempAbonentServiceID, AbonentID,
                                ServiceID, new DateTime(1900, 1, 1, 0, 0, 0), new DateTime(3000, 1, 1, 0, 0, 0),
                                " ", DNID, decimal.One));
                            slAbonentServices.Add(AbonentID, tempListAbServices);
                        }
                }
                catch(Exception ex)
                {
                    // The error is logged under the label GetServiceID() and the method returns
                    // -1. If the failure happens after the ID was read, the returned ID is still
                    // kept.
                    Logger.Exception("GetServiceID()", ex);
                }
            }

            return tempAbonentServiceID;
        }

        /// <summary>
        /// Removes cached records of the subscriber whose record ID matches; an unknown subscriber
        /// changes nothing, and the database is not touched.
        /// </summary>
        public void DeleteByServiceID(int AbonentID, int AbonentServiceID)
        {
            lock (slAbonentServices)
            {
                try
                {
                    List<AbonentServicesRecord> tempListAbServices = null;
                    if (slAbonentServices.TryGetValue(AbonentID, out tempListAbServices))
                        for (int i = 0; i < tempListAbServices.Count; i++)
                            if (tempListAbServices[i].ID == AbonentServiceID)
                                tempListAbServices.RemoveAt(i);
                }
                catch
                {
                }
            }
        }

        #endregion
    }
}
