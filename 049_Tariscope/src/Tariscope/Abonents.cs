/*
 * Loads subscribers for one device type from a stored procedure and groups them by IP address held
 * as a uint. It then answers which subscriber held an IP on a given device at a given time.
 * LoadToAbonents clears and refills the map under a lock on it, and GetAbonentsByIpDevIdDT reads
 * under the same lock. Errors are stored in LastError instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using QuataRo.Shared.Extensions;

namespace Tariscope
{
    /// <summary>
    /// Класс, представляющий абонентов на tariscope
    /// </summary>
    public class Abonents
    {

        #region [ Private fields ] ----------------------------------------
        
        /// <summary>
        /// IP as a uint to every subscriber row for that address; it is also the lock object for
        /// loading and lookup.
        /// </summary>
        private SortedList<uint, List<Abonent>> slIPbyAbonentList = new SortedList<uint, List<Abonent>>();

        private string pbxsType = "NetFlow sensor";
        #endregion
        #region [Properities] --------------------------------
        /// <summary>
        /// Holds the last exception caught by the load or the lookup; the shown code never resets
        /// it on success.
        /// </summary>
        public System.Exception LastError;
        public string PBXsType
        {
            get { return pbxsType; }
            set { pbxsType = value; }
        }

        #endregion

        /// <summary>
        /// Загрузка абонентов из базы данных с группировкой по ip-адресу
        /// </summary>
        /// <param name="sqlConnection"></param>
        /// <returns></returns>
        public int LoadToAbonents(SqlConnection sqlConnection)
        {
            List<Abonent> tempAbonent = null;
                uint tempIP = 0;
                int tempAbonentID = 0;
                DateTime tempStartAbonentedDate, tempEndAbonentedDate, tmpFromDate, tmpToDate;
                long tempAbonentTotalTraffic = 0;
            lock (slIPbyAbonentList)
            {
                try
                {
                    // Clearing first means a failed load leaves only the IP groups built before
                    // the error.
                    slIPbyAbonentList.Clear();
                    
                    DataTable dt = new DataTable();
                    SqlCommand com = new SqlCommand("ab_collector_load_abonents", sqlConnection) { CommandType = CommandType.StoredProcedure };
                    com.Parameters.AddWithValue("@pbxtype", PBXsType);
                    SqlDataAdapter ad = new SqlDataAdapter(com);
                    // The whole result set is buffered into a DataTable before any row is
                    // processed.
                    ad.Fill(dt);
                    foreach (DataRow rec in dt.Rows)
                    {
                        // Column 5 is the IP text, converted by AddressHelpers.StringToIPV4.
                        // Columns 3 and 4 are the device dates and columns 7 and 8 the subscriber
                        // dates. A DBNull in any cast column makes the cast throw and ends the
                        // load with 1.
                        tempIP = AddressHelpers.StringToIPV4(rec[5].ToString());
                        tempAbonentID = (int)rec[0];
                        tempStartAbonentedDate = (DateTime)(rec[7]);
                        tempEndAbonentedDate = (DateTime)(rec[8]);
                        //проверка, чтобы начало действия оборудования было не  раньше абонента

                        if (DateTime.Compare((DateTime)rec[3], tempStartAbonentedDate) > 0)
                        {
                            tmpFromDate = (DateTime)rec[3];
                        }
                        else
                        {
                            tmpFromDate =  tempStartAbonentedDate;
                        }
                        // The effective span is the overlap of the two spans: the later start and
                        // the earlier end. Example: device days 10 to 100 and subscriber days 40
                        // to 200 give days 40 to 100.
                        if (DateTime.Compare((DateTime)rec[4], tempEndAbonentedDate) > 0)
                        {
                            tmpToDate = tempEndAbonentedDate;
                        }
                        else
                        {
                            tmpToDate = (DateTime)rec[4];
                        }
                        // When the overlap is empty, because the start falls after the end, the
                        // row is dropped.
                        if (DateTime.Compare(tmpFromDate, tmpToDate) <= 0)
                        {
                            if (slIPbyAbonentList.TryGetValue(tempIP, out tempAbonent))
                            {
                                tempAbonentTotalTraffic = 1;
                                tempAbonent.Add(new Abonent(tempAbonentID, (int)rec[1], (int)rec[2], (int)rec[6], tmpFromDate, tmpToDate, tempAbonentTotalTraffic));
                                tempAbonent = null;
                            }
                            else
                            {
                                tempAbonent = new List<Abonent>();
                                tempAbonent.Add(new Abonent(tempAbonentID, (int)rec[1], (int)rec[2], (int)rec[6], tmpFromDate, tmpToDate, tempAbonentTotalTraffic));
                                slIPbyAbonentList.Add(tempIP, tempAbonent);
                                tempAbonent = null;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Returns 1 with the exception kept in LastError; 0 means success.
                    LastError = ex;
                    return 1;
                }
            }
            return 0;
        }
        /// <summary>
        /// Функция, производящая выборку списка абонентов по заданному набору критериев: 
        /// ip-адрес абонента, id станции, с которой пришел флаг (по данным из bd3store) и времени, в которое отсылался запрос 
        /// на подсчёт.
        /// </summary>
        /// <param name="AbonentIP">ip-адрес</param>
        /// <param name="devID">id станции </param>
        /// <param name="dt">время</param>
        /// <returns></returns>
        public Abonent GetAbonentsByIpDevIdDT(uint AbonentIP, int devID, DateTime dt)
        {
            // Returns a new Abonent copied from the first row for this IP whose device ID matches
            // and whose span contains dt, so callers cannot change the cached row. It returns null
            // when the IP is unknown or no row matches.
            List<Abonent> tmpAbonent = null;
            
            // Reads under the load lock, so a lookup waits for a reload to finish.
            lock (slIPbyAbonentList)
            if (slIPbyAbonentList.TryGetValue(AbonentIP, out tmpAbonent))
            {
                try
                {
                    foreach (Abonent rec in tmpAbonent)
                    {
                        // Rows are checked in load order, so with overlapping spans on one device
                        // the earliest-loaded row wins.
                        if (rec.onPBXID == devID && rec.IsLiveAbonent(dt))
                        {
                            return new Abonent(rec.AbonentID, rec.onPBXID, rec.PlaneID, rec.DNID, rec.fromDate, rec.toDate, rec.totalTraffic);
                        }
                    }
                }
                catch (Exception ex)
                {
                    LastError = ex;   
                }
            }
            return null;
        }
    }
}
