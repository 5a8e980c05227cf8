/*
 * Caches tariff settings rows in memory and answers lookups on them. LoadToTarifSettings rebuilds
 * two maps from the ab_collector_load_tarifsettings procedure: records grouped by tariff ID, and
 * account descriptions keyed by record ID. Callers first pick a record ID for a tariff, plan and
 * date with GetIDforTarif, then use it to fetch that record's description or its AddCostToCustomIP
 * flag. GetTarifSettingRecordsByTarifID hands out a tariff's whole record list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace Tariscope
{
    /// <summary>
    /// класс, описывающий данные одной записи из таблицы TariffSettings
    /// </summary>
    public class TarifSettingsRecord
    {
        public int Id
        {
            get { return id; }
        }
        public int TarifID
        {
            get { return tarifID; }
        }
        public int PlaneID
        {
            get { return planeID; }
        }
        public DateTime RecDate
        {
            get { return recDate; }
        }
        public int CurrencyID
        {
            get { return currencyID; }
        }
        public decimal Tarif
        {
            get { return tarif; }
        }
        public string AccountsDescription
        {
            get { return accountsDescription; }
        }
        /// <summary>
        /// Read by GetAccountDNsFlagForTarif; when it is true, Tarification keys the charge by the
        /// abonent's DN instead of by the description.
        /// </summary>
        public bool AddCostToCustomIP
        {
            get { return addCostToCustomIP; }
        }

        public TarifSettingsRecord(int ID, int tarID, int plnID, DateTime recordDate, int curID, decimal tar, string accDescr, bool addCostToCustomIp)
        {
            this.id = ID;
            this.tarifID = tarID;
            this.planeID = plnID;
            this.recDate = recordDate;
            this.currencyID = curID;
            this.tarif = tar;
            this.accountsDescription = accDescr;
            this.addCostToCustomIP = addCostToCustomIp;
        }

        #region private часть

        private int id;
        private int tarifID;
        private int planeID;
        private DateTime recDate;
        private int currencyID;
        private decimal tarif;
        private string accountsDescription;
        private bool addCostToCustomIP;
        #endregion
    }

    /// <summary>
    /// класс таблицы TariffSettings
    /// </summary>
    public class TarifSettingsTable
    {
        /// <summary>
        /// Returns 0 on success and 1 on any exception. Both maps are cleared before reading, so a
        /// failure leaves whatever rows were read until then. A record ID that is already in the
        /// description map makes Add throw, which also ends the load with 1.
        /// </summary>
        public int LoadToTarifSettings(SqlConnection sqlConnection)
        {
            string commandText = "ab_collector_load_tarifsettings";
            int tarifID = 0;
            int Id = 0;
            string accDescript = "";
            bool bExcludeTrafficFlag = true;

            // Locks are always taken in this order.
            lock (slTarifSettings)
            {
                lock (slTarifIDvsAccountDescription)
                {
                    try
                    {
                        slTarifSettings.Clear();
                        slTarifIDvsAccountDescription.Clear();

                        SqlCommand command = new SqlCommand(commandText, sqlConnection);
                        command.CommandType = CommandType.StoredProcedure;

                        using (SqlDataReader result = command.ExecuteReader())
                        {
                            List<TarifSettingsRecord> recordList = null;
                            TarifSettingsRecord tsr = null;

                            while (result.Read())
                            {
                                tarifID = result.GetInt32(1);
                                Id = result.GetInt32(0);
                                accDescript = result.GetString(6);
                                bExcludeTrafficFlag = result.GetBoolean(7);

                                slTarifIDvsAccountDescription.Add(Id, accDescript);//ID записи (не тарифа), описание для учетных данных

                                tsr = new TarifSettingsRecord(
                                    Id, //0
                                    tarifID, //1
                                    result.GetInt32(2), //2
                                    result.GetDateTime(3), //3
                                    result.GetInt32(4), //4
                                    result.GetDecimal(5), //5
                                    accDescript, //6
                                    bExcludeTrafficFlag);//7 | флаг проставления тарификации по DN

                                // Rows of one tariff are appended to a single list in the order
                                // the procedure returns them, while the SortedList keeps the
                                // tariffs ordered by ID.
                                if ( slTarifSettings.TryGetValue(tarifID, out recordList) )
                                {
                                    //recordList ссылается на тот объект, что и значение slTarifSettings со специфичным ключом tarifId
                                    recordList.Add(tsr);
                                }
                                else
                                {
                                    recordList = new List<TarifSettingsRecord>();
                                    recordList.Add(tsr);
                                    slTarifSettings.Add(tarifID, recordList);
                                    //теперь recordList ссылается на тот объект, что и значение slTarifSettings со специфичным ключом tarifId
                                }
                            }
                            result.Close();
                        }

                        return 0;
                    }
                    catch
                    {
                        return 1;
                    }
                }
            }
        }

        /// <summary>
        /// Same selection as CalculateTarif: the latest record for the plan not dated after the
        /// flow, or the earliest if all are. Returns 0 when there is none.
        /// </summary>
        public int GetIDforTarif(int tarifID, int planeID, DateTime flowDate)
        {
            // ILocal maps each date of the plan's records to the record ID. The indexer
            // overwrites, so of two records with the same date the one read later wins.
            List<TarifSettingsRecord> allrecords = null;
            int result = 0;
            SortedList<DateTime, int> ILocal = new SortedList<DateTime, int>();

            lock (slTarifSettings)
            {
                if ( slTarifSettings.TryGetValue(tarifID, out allrecords) )
                {
                    foreach (TarifSettingsRecord item in allrecords)
                    {
                        if (item.PlaneID == planeID)
                        {
                            ILocal[item.RecDate] = item.Id;
                        }
                    }

                    if (ILocal.Count > 0)
                    {
                        // With records dated day 1, day 10 and day 20 and a flow on day 15, the
                        // index starts at 2, steps down because day 20 is after the flow, and
                        // stops at day 10. A flow before day 1 stops at index 0 and still gets the
                        // day-1 record.
                        int idxTarif = ILocal.Count - 1;
                        while (idxTarif > 0 && ILocal.Keys[idxTarif] > flowDate)
                            idxTarif--;
                        result = ILocal.Values[idxTarif];//берем последний по дате элемент из списка
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Takes a settings record ID, not a tariff ID, as GetIDforTarif produces it. Returns an
        /// empty string when the ID is unknown, including for the 0 that GetIDforTarif gives when
        /// nothing matches.
        /// </summary>
        public string GetAccountDescriptionForTarif(int IDTarif)
        {
            lock (slTarifIDvsAccountDescription)
            {
                if (slTarifIDvsAccountDescription.ContainsKey(IDTarif))
                {
                    return slTarifIDvsAccountDescription[IDTarif];
                }
            }
            return "";
        }

        /// <summary>
        /// Scans only the records of TarifId for the record IDTarif and returns its
        /// AddCostToCustomIP. An unknown tariff or record yields true, so Tarification then keys
        /// the charge by DN.
        /// </summary>
        public bool GetAccountDNsFlagForTarif(int TarifId, int IDTarif)
        {
            lock (slTarifSettings)
            {
                if (slTarifSettings.ContainsKey(TarifId))
                {
                    foreach (TarifSettingsRecord item in slTarifSettings[TarifId])
                    {
                        if (item.Id == IDTarif)
                        {
                            return item.AddCostToCustomIP;
                        }
                    }
                }
            }
            return true; // default value
        }

        /// <summary>
        /// получение данных из таблицы TariffSettings, согласно связанному IDTariff Tariffication
        /// </summary>
        /// <param name="tarifID"></param>
        /// <returns></returns>
        public List<TarifSettingsRecord> GetTarifSettingRecordsByTarifID(int tarifID)
        {
            // The list returned is the cached object itself, not a copy, and is null when the
            // tariff has no records. A reload builds new lists and does not change one already
            // handed out.
            List<TarifSettingsRecord> result = null;
            lock (slTarifSettings)
            {
                slTarifSettings.TryGetValue(tarifID, out result);
            }
            return result;
        }

        #region private
        /// <summary>
        /// Maps each tariff ID to that tariff's records; wherever both maps are held, this one is
        /// locked before slTarifIDvsAccountDescription.
        /// </summary>
        private SortedList<int,List<TarifSettingsRecord>> slTarifSettings = new SortedList<int, List<TarifSettingsRecord>>();
        /// <summary>
        /// Maps each record ID to its account description; filled row by row alongside
        /// slTarifSettings.
        /// </summary>
        private SortedList<int, string> slTarifIDvsAccountDescription = new SortedList<int, string>();
        #endregion
    }
}
