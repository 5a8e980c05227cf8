/*
 * Charges network traffic to abonents by adding per-flow costs and byte counts up in memory and
 * writing them to the database in batches. LoadDatabaseInfo fills the reference caches once, then
 * starts two timers. ChargeBytes runs once per flow: it resolves abonent, tariff, service and
 * abonent service, then adds the cost to AbonentsCostsList and the traffic to AbonentTrafficList
 * under one composite key. The charge timer snapshots the costs and writes them on a background
 * thread. The traffic timer writes pending traffic under its lock, and FlushData runs both writers
 * on the calling thread. The key's pipe-separated fields are built in ChargeBytes and read by
 * position in both writers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Timers;

namespace Tariscope
{
    public class Tarification
    {
        /// <summary>
        /// Each method opens its own connection from this string, so it has to be set before
        /// LoadDatabaseInfo or ChargeBytes runs.
        /// </summary>
        public string ConnectionString { get; set; }

        /// <summary>
        /// Milliseconds between charge writes; 5000 unless set.
        /// </summary>
        public double IntervalUpdateCharge
        {
            set { timerUpdateCharge.Interval = value; }
        }
        /// <summary>
        /// Milliseconds between traffic writes; 5000 unless set.
        /// </summary>
        public double IntervalUpdateTraffic
        {
            set { timerUpdateTraffic.Interval = value; }
        }

        /// <summary>
        /// чтение основных данных для тарификации из базы - один раз при старте сервиса (при запуске)
        /// </summary>
        public void LoadDatabaseInfo()
        {
            using (SqlConnection connection = new SqlConnection(this.ConnectionString))
            {
                try
                {
                    connection.Open();

                    #region initial data
                    // Each loader returns 0 on success and a positive value on failure; the first
                    // failure skips every later loader and both timer starts, and the catch
                    // below logs it.
                    if ( abonents.LoadToAbonents(connection) > 0)
                        throw new Exception("Tarification: Error in LoadToAbonents()");

                    if ( tarifSettings.LoadToTarifSettings(connection) > 0)
                        throw new Exception("Tarification: Error in LoadToTarifSettings()");

                    if ( services.LoadServicesFromTariscope(connection) > 0)
                        throw new Exception("Tarification: Error in LoadServicesFromTariscope()");

                    if ( abonentServices.LoadAbonentServicesFromTariscope(connection) > 0)
                        throw new Exception("Tarification: Error in LoadAbonentServicesFromTariscope()");

                    if (zonesTarifs.LoadToZonesTarifs(connection) > 0)
                        throw new Exception("Tarification: Error in LoadToZonesTarifs()");

                    if (trafficScaleRanges.LoadToTrafficScaleRanges(connection) > 0)
                        throw new Exception("Tarification: Error in LoadToTrafficScaleRanges()");

                    if (dateModifiers.LoadToDateModifiers(connection) > 0)
                        throw new Exception("Tarification: Error in LoadToDateModifiers()");

                    if (tarifModifiers.LoadToTarifModifiers(connection) > 0)
                        throw new Exception("Tarification: Error in LoadToTarifModifiers()");

                    // The currency rates load without a status check, so only an exception from it
                    // keeps the timers below from starting.
                    this.CurrencyRatesCache.LoadToCurrencyFromDB(connection);
                    #endregion

                    // Set before the timers start, since ChargeBytes seeds each month's traffic
                    // total from accountHistory.
                    accountHistory.ConnectionString = this.ConnectionString;

                    // The timers start only after every load has succeeded, so no write pass runs
                    // against empty caches.
                    timerUpdateCharge.Elapsed += new ElapsedEventHandler(timerUpdateCharge_Elapsed);
                    timerUpdateCharge.Start();

                    timerUpdateTraffic.Elapsed += new ElapsedEventHandler(timerUpdateTraffic_Elapsed);
                    timerUpdateTraffic.Start();
                }
                catch (Exception err)
                {
                    Logger.Exception("LoadDatabaseInfo()", err);
                }
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread at each interval. ChargeTrafficThread holds the traffic
        /// lock for its whole pass, so ticks that overlap wait for each other.
        /// </summary>
        void timerUpdateTraffic_Elapsed(object sender, ElapsedEventArgs e)
        {
            ChargeTrafficThread(null);
        }

        /// <summary>
        /// Copies the pending charges above 0.01 into a snapshot and resets them to zero inside the
        /// lock, then writes the snapshot on a new thread so the tick returns at once. Smaller
        /// amounts stay and keep growing: 0.004 added three times reaches 0.012 and is sent on the
        /// next tick.
        /// </summary>
        void timerUpdateCharge_Elapsed(object sender, ElapsedEventArgs e)
        {
            SortedList<string, decimal> values = new SortedList<string, decimal>();

            //в этом блоке можно осуществить изменение 
            //списка с одновременным обновлением только тех
            //параметров, которые находятся тут, а не всех
            lock (AbonentsCostsList)
            {
                for (int i = 0; i < AbonentsCostsList.Count; i++)
                {
                    string[] keys = AbonentsCostsList.Keys[i].Split('|');

                    if (AbonentsCostsList.Values[i] > (decimal)0.01)
                    {
                        values.Add(AbonentsCostsList.Keys[i], AbonentsCostsList.Values[i]);

                        // Assigning through the indexer to an existing key changes neither Count
                        // nor order, so the index loop stays valid.
                        AbonentsCostsList[AbonentsCostsList.Keys[i]] = 0;
                    }
                }
            }
            Thread thrUpdateCharge = new Thread(ChargeCostThread);
            thrUpdateCharge.Name = "thrUpdateCharge";
            // A background thread does not keep the process alive, so a write still running at
            // exit is cut off; FlushData writes on the calling thread instead.
            thrUpdateCharge.IsBackground = true;
            thrUpdateCharge.Start(values);
            
        }

        /// <summary>
        /// чтение данных для конвертации
        /// </summary>
        public void LoadCurrencyRates()
        {
            // Reloads only the currency rates, on a connection of its own, and logs any error
            // instead of throwing it.
            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                try
                {
                    connection.Open();

                    this.CurrencyRatesCache.LoadToCurrencyFromDB(connection);
                }
                catch (Exception err)
                {
                    Logger.Exception(err);
                }
            }
        }

        /// <summary>
        /// тарификация
        /// </summary>
        public void ChargeBytes(uint AbonentIP, int EquipmentID, int ZoneID, DateTime FlowDateTime, ulong BytesTransferred)
        {
            // A flow with no abonent for its IP, equipment and time, or with no abonent service,
            // is dropped without a charge. Database and lookup errors are logged, not thrown.
            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                try
                {
                    connection.Open();

                    Abonent abonent = abonents.GetAbonentsByIpDevIdDT(AbonentIP, EquipmentID, FlowDateTime);

                    if (abonent != null)
                    {
                        int abonentID = abonent.AbonentID;
                        int planeID = abonent.PlaneID;

                        // The zone decides both the tariff and the provider whose calendar
                        // CalculateTarif uses for the day type.
                        int tarifID = zonesTarifs.GetTarifID(ZoneID);
                        int ProviderId = zonesTarifs.GetProviderID(ZoneID);
                        int abonServicesId = 0;
                        string key = "";
                        try
                        {
                            // The settings record chosen for the plan and flow date supplies the
                            // account description. GetServiceID then finds or creates a service of
                            // that name, so each description becomes a service of its own.
                            string accountDescription = tarifSettings.GetAccountDescriptionForTarif(tarifSettings.GetIDforTarif(tarifID, planeID, FlowDateTime));
                            int serviceID = services.GetServiceID(accountDescription, connection);

                            // When this flag is true the charge is tracked per DN: the abonent
                            // service is looked up for the abonent's DNID, and the key holds that
                            // DNID and '_' instead of the description. Otherwise DN 0 and the
                            // description are used.
                            bool bAccountDNs = tarifSettings.GetAccountDNsFlagForTarif(tarifID, tarifSettings.GetIDforTarif(tarifID, planeID, FlowDateTime));

                            abonServicesId = abonentServices.GetAbonentServiceID(abonentID, serviceID, (bAccountDNs) ? (abonent.DNID) : 0, connection);
                            if (abonServicesId == 0)
                            {
                                return;
                            }

                            // The key covers the calendar month of the flow: a flow on the 15th of
                            // a 30-day month gives the 1st at 00:00:00 to the 30th at 23:59:59.
                            DateTime dateFrom = new DateTime(FlowDateTime.Year, FlowDateTime.Month, 1, 0, 0, 0);
                            DateTime dateTo = new DateTime(FlowDateTime.Year, FlowDateTime.Month, DateTime.DaysInMonth(FlowDateTime.Year, FlowDateTime.Month), 23, 59, 59);

                            // Abonent 5, abonent service 12, no DN tracking and description D give
                            // the key 5|12|from|to|0|D; the writers read fields 0, 1, 2, 4 and 5.
                            key = abonentID + "|" + abonServicesId + "|" + dateFrom.ToString("yyyyMMdd hhmmss") + "|" + dateTo.ToString("yyyyMMdd hhmmss") + "|" + (bAccountDNs ? (abonent.DNID.ToString()) : "0") + "|" + (bAccountDNs ? ("_") : accountDescription);

                            lock (AbonentTrafficList)
                            {
                                // The first flow for a key seeds its traffic total from the
                                // account history for that month and opens a zero cost entry. The
                                // cost lock is taken inside the traffic lock here.
                                if (!AbonentTrafficList.ContainsKey(key))
                                {
                                    AbonentTrafficList.Add(key, new AbonentTraffic() { TotalAmount = accountHistory.GetCurrentTraffic(abonentID, abonServicesId, dateFrom, dateTo) });

                                    lock (AbonentsCostsList)
                                    {
                                        // Cost entries are never removed, so when a key returns
                                        // after ChargeTrafficThread dropped its traffic entry, the
                                        // old cost entry is found and only this debug line is
                                        // written.
                                        if (!AbonentsCostsList.ContainsKey(key))
                                            AbonentsCostsList.Add(key, 0);
                                        else
                                            Logger.Debug("Unknown Abonent key found! " + key);
                                    }
                                }
                            }
                        }
                        catch (Exception errInner)
                        {
                            Logger.Exception(" Error retrieving subscriber traffic and charge in ExecTarification() ", errInner);
                        }

                        // If the setup above threw, key may still be empty or missing from the
                        // list, and the flow is dropped here.
                        if (!AbonentTrafficList.ContainsKey(key))
                        {
                            Debug.WriteLine(string.Format("No key {0} - {1}", abonentID, abonServicesId));
                            return;
                        }

                        // The month's total so far selects the scale ranges that the new bytes
                        // fall into.
                        ulong totalTraffic = AbonentTrafficList[key].TotalAmount;                        

                        int retID = -1;
                        // retID is the settings record ID that CalculateTarif chose, or -1 when
                        // the plan has none; in that case tcost stays null and nothing is charged.
                        decimal price = CalculateTarif(tarifID, planeID, FlowDateTime, ProviderId, out retID);
                        List<TrafficCost> tcost = null;
                        if (retID != -1)
                            tcost = CalculateScaledTarif(retID, totalTraffic, BytesTransferred);

                        if (price == -1)
                        {
                            price = 0;
                        }

                        if (tcost != null)
                        {
                            foreach (TrafficCost tr in tcost)
                            {
                                // The cost is TrafficRate divided by 1,048,576, times price, times
                                // ScaleFactor. For example, 2,097,152 at price 0.5 and factor 1.2
                                // gives 2 × 0.6 = 1.2.
                                decimal cost = (((decimal)tr.TrafficRate / 1048576) * (price * (decimal)tr.ScaleFactor));

                                lock (AbonentsCostsList)
                                {
                                    // The entry exists because it was created together with the
                                    // traffic entry; if it is missing, the indexer throws and the
                                    // outer catch logs the error.
                                    AbonentsCostsList[key] += cost;
                                }
                                lock (AbonentTrafficList)
                                {
                                    // ChargeTrafficThread may have removed the key since the
                                    // earlier check, so it is tested again under the lock.
                                    if (AbonentTrafficList.ContainsKey(key))
                                    {
                                        AbonentTrafficList[key].AddActiveAmount(tr.TrafficRate);
                                    }
                                    else
                                    {
                                        Debug.WriteLine("slistTotalAbobetTraffic Не уложился в синхронихацию-ещё нет нового ключа. функция тарификации. Нет ключа: " + key);
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception err)
                {
                    Logger.Exception("ExecTarification", err);
                }
            }
        }

        /// <summary>
        /// расчет стоимости на основе исходных данных периода времени (тариф "стоимость"), на основании данных, на которые поступил трафик
        /// </summary>
        /// <returns>стоимость</returns>
        public decimal CalculateTarif(int tarifID, int planeID, DateTime flowDate, int ProviderId, out int retID)
        {
            // Returns the price in the main currency for the settings record chosen by plan and
            // date, and returns that record's ID through retID. With no matching record it returns
            // 0 and sets retID to -1.
            decimal price = 0;
            decimal defaultPrice = 0;
            int IDTarif = -1;

            int Hour;                           
            int dayType;                    
            decimal pricetemp = 0;
            int currencyID = 0;
            List<TarifSettingsRecord> lsTSR = null;
            List<TarifModifiers> lsTMod = null;
            SortedList<DateTime, int> ILocal = new SortedList<DateTime,int>();

            Hour = flowDate.Hour;
            // The day type comes from the provider's date modifiers and, together with the hour,
            // selects a price modifier below.
            dayType = dateModifiers.GetDayType(flowDate, ProviderId);

            /***  Получаем стоимость тарифа из таблицы тарифов  ***/
            lsTSR = tarifSettings.GetTarifSettingRecordsByTarifID(tarifID);

            if (lsTSR != null)
            {
                //Отсекаем записи в тарифной таблице не относящиеся к Абоненту
                foreach (TarifSettingsRecord LTSR in lsTSR)
                {
                    if (LTSR.PlaneID == planeID)
                    {
                        ILocal[LTSR.RecDate] = LTSR.Id;
                    }
                }

                //проверка на корректность списка
                if (ILocal.Count > 0)
                {
                    // The record with the latest date not after the flow date wins; if all lie
                    // after it, the earliest is used.
                    int idxTarif = ILocal.Count - 1;
                    while (idxTarif > 0 && ILocal.Keys[idxTarif] > flowDate)
                        idxTarif--;
                    IDTarif = ILocal.Values[idxTarif];//берем последний по дате элемент из списка

                    // A second pass over the tariff's records takes the chosen record's base price
                    // and currency.
                    foreach (TarifSettingsRecord LTSR in lsTSR)
                    {
                        if (LTSR.Id == IDTarif)
	                    {
                            defaultPrice = LTSR.Tarif;
                            currencyID = LTSR.CurrencyID;
		                    break;
	                    }
                    }
                    
                }
               
            }
            if (IDTarif != -1)
                {
                    lsTMod = tarifModifiers.GetTarifModifiersListByIDTarif(IDTarif);
                
                    /***  Получаем стоимость трафика из tariscope_tarifmodifiers ***/
                    if (lsTMod != null)
                    {
                        foreach (TarifModifiers LocTMod in lsTMod)
                        {
                            // The first modifier for this record wins if its day type matches and
                            // its hour range holds the flow hour, both ends inclusive. TimeFrom 8
                            // and TimeTo 18 match a flow at 18:45, since Hour is 18.
                            if (LocTMod.TarifID == IDTarif && LocTMod.DayType == dayType && LocTMod.TimeFrom <= Hour && Hour <= LocTMod.TimeTo)
                            {
                                //нашли стоимость трафика !!!
                                price = LocTMod.Tarif;
                                break;
                            }
                        }
                    }
                    // A modifier price of 0 cannot be told apart from no match, so in that case
                    // the record's base price is kept.
                    if (price != 0)
                    {
                        defaultPrice = price;
                    }

                    pricetemp = CurrencyRatesCache.ConvertToMainCurrency(flowDate, currencyID, defaultPrice);

                }

            // отдаем ID тарифа и стоимость
            retID = IDTarif;
            return pricetemp;
        }

        /// <summary>
        /// расчет стоимости на отдельно взятый трафик
        /// </summary>
        /// <param name="IDTarif">идентификатор записи тарифа</param>
        /// <param name="totalTraffic">общиий почасовой трафик</param>
        /// <param name="flowBytes">трафик за период "стоимости"</param>
        /// <returns>стоимость за трафик</returns>
        public List<TrafficCost> CalculateScaledTarif(int IDTarif, ulong totalTraffic, ulong flowBytes)
        {
            return trafficScaleRanges.GetScaleFactor(IDTarif, totalTraffic, flowBytes);
        }

        /// <summary>
        /// Writes each snapshot entry through ab_accounts_addcosttoaccount2 as a charge with no
        /// used amount, reusing one command and rebinding its parameters for each key.
        /// </summary>
        public void ChargeCostThread(object ThreadParameter)
        {
            // Receives a snapshot taken under the lock, either from the timer or from FlushData.
            SortedList<string, decimal> threadTarifTempCost = (SortedList<string, decimal>)ThreadParameter;

            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                try
                {
                    connection.Open();

                    SqlCommand sqlInsertChargeToBase = MSSQL.NewCommand(connection, "ab_accounts_addcosttoaccount2", true);

                    // A failed insert on one key is logged and its charge is returned to the live
                    // list, and the loop goes on with the later keys.
                    for (int i = 0; i < threadTarifTempCost.Count; ++i)
                    {
                        // The key fields are read by position. Field 0 is the abonent and field 1
                        // the abonent service. Field 2 is the month start. In field 4, a DN of 0
                        // becomes NULL, and in field 5 a '_' description becomes NULL. A key that
                        // fails to parse throws outside the inner try, which ends the loop in the
                        // outer catch.
                        string[] sKey = threadTarifTempCost.Keys[i].Split('|');

                        sqlInsertChargeToBase.Parameters["@abonentid"].Value = Int32.Parse(sKey[0]);
                        sqlInsertChargeToBase.Parameters["@serviceid"].Value = Int32.Parse(sKey[1]);
                        int dnid = Int32.Parse(sKey[4]);
                        sqlInsertChargeToBase.Parameters["@dnid"].Value = (dnid == 0) ? DBNull.Value : (object)(dnid);
                        sqlInsertChargeToBase.Parameters["@accountdescription"].Value = (sKey[5] == "_") ? (DBNull.Value) : (object)(sKey[5]);
                        sqlInsertChargeToBase.Parameters["@servicedate"].Value = DateTime.ParseExact(sKey[2], "yyyyMMdd hhmmss", null);
                        sqlInsertChargeToBase.Parameters["@serviceusedamount"].Value = DBNull.Value;
                        sqlInsertChargeToBase.Parameters["@charge"].Value = threadTarifTempCost.Values[i];

                        try
                        {
                            sqlInsertChargeToBase.ExecuteNonQuery();
                        }
                        catch (Exception errInsert)
                        {
                            Logger.Exception("WriteChargeToBase() ", errInsert);
                            string failedKey = threadTarifTempCost.Keys[i];
                            lock (AbonentsCostsList)
                            {
                                if (AbonentsCostsList.ContainsKey(failedKey))
                                    AbonentsCostsList[failedKey] += threadTarifTempCost.Values[i];
                                else
                                    AbonentsCostsList.Add(failedKey, threadTarifTempCost.Values[i]);
                            }
                        }
                    }
                }
                catch (Exception err)
                {
                    Logger.Exception("WriteChargeToBase() ", err);
                }
            }
        }

        /// <summary>
        /// Writes each entry whose Amount is above 0 as a used amount with no charge. The traffic
        /// lock is held for the whole pass, database calls included, so ChargeBytes waits on it
        /// meanwhile.
        /// </summary>
        public void ChargeTrafficThread(object ThreadParameter)
        {
            lock (AbonentTrafficList)
            {
                try
                {
                    using (SqlConnection connection = new SqlConnection(ConnectionString))
                    {
                        connection.Open();

                        SqlCommand sqlInsertChargeToBase = MSSQL.NewCommand(connection, "ab_accounts_addcosttoaccount2", true);

                        List<KeyValuePair<int, int>> keysToDelete = new List<KeyValuePair<int, int>>();

                        for (int i = 0; i < AbonentTrafficList.Count; i++)
                        {
                            string key = AbonentTrafficList.Keys[i];
                            AbonentTraffic at = AbonentTrafficList.Values[i];

                            string[] keys = key.Split('|');

                            if (at.Amount > 0)
                            {
                                sqlInsertChargeToBase.Parameters["@abonentid"].Value = Int32.Parse(keys[0]);
                                sqlInsertChargeToBase.Parameters["@serviceid"].Value = Int32.Parse(keys[1]);
                                int dnid = Int32.Parse(keys[4]);
                                sqlInsertChargeToBase.Parameters["@dnid"].Value = (dnid == 0) ? DBNull.Value : (object)(dnid);
                                sqlInsertChargeToBase.Parameters["@accountdescription"].Value = (keys[5] == "_") ? (DBNull.Value) : (object)(keys[5]);
                                sqlInsertChargeToBase.Parameters["@servicedate"].Value = DateTime.ParseExact(keys[2], "yyyyMMdd hhmmss", null);
                                sqlInsertChargeToBase.Parameters["@serviceusedamount"].Value = at.Amount;
                                sqlInsertChargeToBase.Parameters["@charge"].Value = DBNull.Value;

                                try
                                {
                                    #region traffic
                                    sqlInsertChargeToBase.ExecuteNonQuery();
                                    // A nonzero first parameter means the account row was found.
                                    // The value the procedure leaves in @serviceusedamount then
                                    // becomes the new month total, and the pending amount is
                                    // cleared. A zero queues the abonent and service pair for
                                    // removal.
                                    if ((int)sqlInsertChargeToBase.Parameters[0].Value != 0)
                                    {
                                        ulong total_amount = Convert.ToUInt64(sqlInsertChargeToBase.Parameters["@serviceusedamount"].Value);
                                        AbonentTrafficList[key].TotalAmount = total_amount;
                                        AbonentTrafficList[key].Amount = 0;
                                    }
                                    else //если нет такого ключа, отдаем на вытирание
                                    {
                                        Debug.WriteLine("Уже нет ключа " + int.Parse(keys[0]).ToString() + " - " + int.Parse(keys[1]).ToString());
                                        keysToDelete.Add(new KeyValuePair<int,int>(int.Parse(keys[0]),  int.Parse(keys[1]))  );
                                    }
                                    #endregion
                                }
                                catch (TimeoutException)
                                {
                                    
                                }
                                // A deadlock (1205), a timeout (-2) or a lost connection (class 20 and up)
                                // keeps the entry for the next pass; another SQL error counts as the
                                // service being gone.
                                catch (SqlException errSql) when (errSql.Class < 20 && errSql.Number != 1205 && errSql.Number != -2)
                                {
                                    Debug.WriteLine("исключение !Уже нет ключа " + int.Parse(keys[0]).ToString() + " - " + int.Parse(keys[1]).ToString());
                                    keysToDelete.Add(new KeyValuePair<int, int>(int.Parse(keys[0]), int.Parse(keys[1])));
                                }
                                catch (Exception err)
                                {
                                    // Any other failure is logged and leaves the entry and its
                                    // pending amount for the next pass.
                                    Logger.Exception("sqlUpdateAbonentHistoryUsedAmount.ExecuteNonQuery()", err);
                                }
                            }
                        }

                        // Removal runs after the write loop so that loop's indexes stay valid.
                        // Every key starting with abonent|service| is removed, across all months
                        // and DNs; the trailing '|' keeps the pair 1, 2 from matching a key that
                        // starts 1|23|.
                        foreach (var item in keysToDelete)
                        {
                            for (int i = 0; i < AbonentTrafficList.Count; i++)
                            {
                                if (AbonentTrafficList.Keys[i].StartsWith(item.Key.ToString() + "|" + item.Value.ToString() + "|") )
                                {
                                    AbonentTrafficList.RemoveAt(i);
                                    // Stepping back after RemoveAt re-examines the entry that
                                    // moved into index i.
                                    i--;
                                }
                                // The same pair is passed to abonentServices.DeleteByServiceID
                                // once for each index the scan visits.
                                abonentServices.DeleteByServiceID(item.Key, item.Value);
                            }
                        }
                    }
                }
                catch (Exception err)
                {
                    Logger.Exception("WriteTrafficToBase()", err);
                }
            }
        }

        /// <summary>
        /// метод, сбрасывающий все накопленные данные в базу.
        /// </summary>
        public void FlushData()
        {
            // Unlike the timer's snapshot, this one takes every cost entry, including those at or
            // below 0.01. Both writers then run on the calling thread, so both passes have
            // finished when this returns.
            try
            {
                SortedList<string, decimal> values;
                lock (AbonentsCostsList)
                {
                    values = new SortedList<string, decimal>(AbonentsCostsList);
                    for (int i = 0; i < AbonentsCostsList.Count; i++)
                        AbonentsCostsList[AbonentsCostsList.Keys[i]] = 0;
                }
                ChargeCostThread(values);
                ChargeTrafficThread(null);
            }
            catch (Exception err)
            {
                Logger.Exception("FlushData()", err);
            }
        }

        #region приватные свойства и методы

        private SqlCommand sqlTestCommand = new SqlCommand("print 'ok' ");

        #region данные, для которых применен механизм синхронизации

        /// <summary>
        /// Wherever both lists are held, this one is locked first and AbonentsCostsList second.
        /// Each value keeps the month total in TotalAmount and, in Amount, what the next traffic
        /// pass writes.
        /// </summary>
        private SortedList<string, AbonentTraffic> AbonentTrafficList = new SortedList<string, AbonentTraffic>();//(абонент + услуга + даты + DN + описание, его трафик данные)

        /// <summary>
        /// Unsent charge per key in the main currency; the writers zero amounts or add them back
        /// but never remove a key.
        /// </summary>
        private SortedList<string, decimal> AbonentsCostsList = new SortedList<string, decimal>();//(ключ идентификации, его стоимость)

        private List<TarifTempCost> listTarifTempCost = new List<TarifTempCost>();
            #endregion

        /// <summary>
        /// Reference caches filled by LoadDatabaseInfo; UpdateDBData reloads the first four of
        /// them.
        /// </summary>
        private Abonents abonents = new Abonents();
        private TarifSettingsTable tarifSettings = new TarifSettingsTable();
        private ServicesTable services = new ServicesTable();
        private AbonentServicesTable abonentServices = new AbonentServicesTable();
        private AccountHistoryRecordTable accountHistory = new AccountHistoryRecordTable();
        private ZonesTarifs zonesTarifs = new ZonesTarifs();
        private TrafficScaleRangesTable trafficScaleRanges = new TrafficScaleRangesTable();
        private DateModifiers dateModifiers = new DateModifiers();
        private TarifModifiersTable tarifModifiers = new TarifModifiersTable();
        private CurrencyRatesCache CurrencyRatesCache = new CurrencyRatesCache();

        //таймер обновления стоимости в БД
        System.Timers.Timer timerUpdateCharge = new System.Timers.Timer(5000);
        //таймер обновления трафика в БД
        System.Timers.Timer timerUpdateTraffic = new System.Timers.Timer(5000);

        #region UpdateDBData

        /// <summary>
        /// Reloads abonents, tariff settings, services and abonent services on a connection of its
        /// own, stopping at the first failure, then clears the account history cache under its
        /// lock.
        /// </summary>
        void UpdateDBData(SqlConnection connection)
        {
            Debug.WriteLine("Началось обновление данных из БД > " + DateTime.Now.ToString("mm:ss.ms"));

            using (SqlConnection connection2 = new SqlConnection(ConnectionString))
            {
                try
                {
                    connection2.Open();

                    #region данные для тарификации
                    if (abonents.LoadToAbonents(connection2) > 0)
                    {
                        // When the abonent loader kept its exception, that exception's message,
                        // module and method go into the logged message.
                        Exception ex = abonents.LastError;
                        if (ex != null)
                            throw new Exception(string.Format("Error in LoadToAbonents()\nmsg: {0}\nmodule:{1}\nmethod:{2}",
                                ex.Message, ex.TargetSite.Module.Name, ex.TargetSite.Name));
                        else
                            throw new Exception("Error in LoadToAbonents()");
                    }

                    if (tarifSettings.LoadToTarifSettings(connection2) > 0)
                        throw new Exception(" Error in LoadToTarifSettings()");

                    if (services.LoadServicesFromTariscope(connection2) > 0)
                        throw new Exception(" Error in LoadServicesFromTariscope()");

                    if (abonentServices.LoadAbonentServicesFromTariscope(connection2) > 0)
                        throw new Exception(" Error in LoadAbonentServicesFromTariscope()");

                    lock (accountHistory)
                    {
                        accountHistory.ClearAccountHistory();
                    }

                    #endregion
                }
                catch (Exception err)
                {
                    Logger.Exception("UpdateDbData()", err);
                }
            }

            Debug.WriteLine("Завершилось обновление данных из БД > " + DateTime.Now.ToString("mm:ss.ms"));
            
        }
        #endregion

        private object syncCheck = new object();

        #endregion
        private static object TarificationLocker = new object();
    }
}
