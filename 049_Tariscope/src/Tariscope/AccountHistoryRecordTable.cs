/*
 * Caches account records per subscriber, service and start date, fetching misses from the
 * ab_mc_getaccountrecord stored procedure over a new connection opened from ConnectionString.
 * GetCurrentTraffic and GetCurrentCharge build the same string key and look it up. On a miss, they
 * call the procedure, read its output parameters, cache a record and return the value they need.
 * ClearAccountHistory empties the cache and is the only method that locks it; the two getters read
 * and add without a lock.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace Tariscope
{
    /// <summary>
    /// Класс, обеспечивающий кэширование записей об использовании услуг абонентов.
    /// </summary>
    public class AccountHistoryRecordTable
    {
        #region [fields]----------------------
        /// <summary>
        /// Хранилище объектов AccountHistoryRecord
        /// </summary>
        private SortedList<string, AccountHistoryRecord> AccountHistoryRecords = new SortedList<string, AccountHistoryRecord>();

        /// <summary>
        /// Строка подключения
        /// </summary>
        public string ConnectionString;

        #endregion fields

        #region [public methods] -------------------
        /// <summary>
        /// Очистка кэша записей об использовании услуг абонентов
        /// </summary>
        public void ClearAccountHistory()
        {
            // Clearing forces the next getter calls to query the database again.
            lock (AccountHistoryRecords)
            {
                AccountHistoryRecords.Clear();
            }
        }
        /// <summary>
        /// Функция получения трафика определённого абонента,определённой услуги за определённый период
        /// </summary>
        /// <param name="AbonentID"></param>
        /// <param name="ServiceID"></param>
        /// <param name="FromDate"></param>
        /// <param name="ToDate"></param>
        /// <returns></returns>
        public ulong GetCurrentTraffic(int AbonentID, int ServiceID, DateTime FromDate, DateTime ToDate)
        {
            // The key joins subscriber ID, service ID and FromDate twice with '|'. ToDate is not
            // part of the key, so calls that differ only in ToDate share one cached record. For
            // subscriber 5 and service 2, the key begins '5|2|'.
            string hisRecordFindingString = AbonentID.ToString() + "|" + ServiceID.ToString() + "|" + FromDate.ToString("yyyyMMdd hhmmss") + "|" + FromDate.ToString("yyyyMMdd hhmmss");
            if (AccountHistoryRecords.ContainsKey(hisRecordFindingString))
            {
                                    return AccountHistoryRecords[hisRecordFindingString].ServiceUsedAmount;
            }
                using (SqlConnection Connection = new SqlConnection(ConnectionString))
                {
                    Connection.Open();
                    // Output parameter 0 is read as the record ID, and the named outputs
                    // @outtraffic and @outcharge carry the amounts.
                    SqlCommand scm = MSSQL.NewCommand(Connection, "ab_mc_getaccountrecord", true);
                    scm.Parameters["@abonentid"].Value = AbonentID;
                    scm.Parameters["@serviceid"].Value = ServiceID;
                    // Only FromDate's calendar day, at 00:00:01, is sent, so the time of FromDate
                    // does not reach the database.
                    scm.Parameters["@servicedate"].Value = new SqlDateTime(FromDate.Year, FromDate.Month, FromDate.Day, 0, 0, 1);
                    scm.ExecuteNonQuery();
                    // A missing record ID returns 0 and caches nothing, so the next call queries
                    // again.
                    if (scm.Parameters[0].Value == DBNull.Value || scm.Parameters[0].Value == null)
                    {
                        return 0;
                    }
                    // The unboxing cast requires the output to be an Int32.
                    int tempAccountRecordID = (int)scm.Parameters[0].Value;
                    ulong tempTraffic = 0;
                    if (scm.Parameters["@outtraffic"].Value != DBNull.Value && scm.Parameters["@outtraffic"].Value != null)
                        { tempTraffic = Convert.ToUInt64(scm.Parameters["@outtraffic"].Value); }
                    decimal tempCharge;
                    tempCharge = 0;
                    if (scm.Parameters["@outcharge"].Value != DBNull.Value && scm.Parameters["@outcharge"].Value != null)
                        { tempCharge = (decimal)scm.Parameters["@outcharge"].Value; }
                    // SortedList.Add throws ArgumentException if the key is already present.
                    AccountHistoryRecords.Add(hisRecordFindingString, new AccountHistoryRecord(tempAccountRecordID, AbonentID, ServiceID, tempCharge, FromDate, ToDate, tempTraffic));
                    return tempTraffic;
                }
        }

        /// <summary>
        /// Функция для получения величины стоимости использованного выбранной услугой трафика выбранного абонента
        /// </summary>
        /// <param name="AbonentID"></param>
        /// <param name="ServiceID"></param>
        /// <param name="FromDate"></param>
        /// <param name="ToDate"></param>
        /// <returns></returns>
        public decimal GetCurrentCharge(int AbonentID, int ServiceID, DateTime FromDate, DateTime ToDate)
        {
            
            // The catch only rethrows, so exceptions reach the caller just as they do from
            // GetCurrentTraffic.
            try
            {
                string hisRecordFindingString = AbonentID.ToString() + "|" + ServiceID.ToString() + "|" + FromDate.ToString("yyyyMMdd hhmmss") + "|" + FromDate.ToString("yyyyMMdd hhmmss");
                AccountHistoryRecord HistoryRecord = null;
                 if (AccountHistoryRecords.TryGetValue(hisRecordFindingString, out HistoryRecord))
                {
                    return HistoryRecord.Charge;
                }
                 using (SqlConnection Connection = new SqlConnection(ConnectionString))
                 {
                    Connection.Open();
                    SqlCommand scm = MSSQL.NewCommand(Connection, "ab_mc_getaccountrecord", true);
                    scm.Parameters["@abonentid"].Value = AbonentID;
                    scm.Parameters["@serviceid"].Value = ServiceID;
                    // Unlike GetCurrentTraffic, this passes the full FromDate with its time.
                    // Because both methods build the same cache key, whichever method runs first
                    // for a key decides the cached values.
                    scm.Parameters["@servicedate"].Value = FromDate;
                    scm.ExecuteNonQuery();


                     // A null record ID means there is no record, and the method returns zero
                     // charge without caching anything; a null charge or traffic counts as zero.
                     if (scm.Parameters[0].Value == DBNull.Value || scm.Parameters[0].Value == null)
                     {
                         return 0;
                     }
                     int tempAccountRecordID = (int)scm.Parameters[0].Value;
                    decimal tempCharge = 0;
                    if (scm.Parameters["@outcharge"].Value != DBNull.Value && scm.Parameters["@outcharge"].Value != null)
                        { tempCharge = Convert.ToDecimal(scm.Parameters["@outcharge"].Value); }
                    ulong tempTraffic = 0;
                    if (scm.Parameters["@outtraffic"].Value != DBNull.Value && scm.Parameters["@outtraffic"].Value != null)
                        { tempTraffic = Convert.ToUInt64(scm.Parameters["@outtraffic"].Value); }
                    // Both the charge and the traffic are cached, so a later GetCurrentTraffic
                    // with the same key is answered from memory.
                    AccountHistoryRecords.Add(hisRecordFindingString,new AccountHistoryRecord(tempAccountRecordID, AbonentID, ServiceID, tempCharge, FromDate, ToDate, tempTraffic));
                    return tempCharge;
                }
            }
            catch
            {
                throw;
            }
        }
        #endregion public methods
    }

}
