/*
 * Loads, edits, copies, deletes and exports service rates through the Tariscope data-access
 * classes. Each database method opens its own connection from TariscopeSettings, works through
 * Tarifs, TarifSettings, TarifModifiers and TarifStages, and disposes the connection before
 * returning. LoadRate fills a ServiceRateSettingsModel with one settings entry per dated rate
 * setting, plus a modifier processor keyed by that setting's ID. The processor holds a common
 * entry, the modifiers and the stages. AddRate and EditRate walk the same store structure back
 * into the database. For listing, LoadRates feeds Search and Sort, and the ITariscopeExportTable
 * members read the ForExport list, which must be assigned before an export runs.
 */
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// Combines a column set from CookieBase with the export contract. The nine Columns keys, the
    /// ColumnHeaders entries and the GetCellText cases are matched by position, so their order must
    /// stay the same.
    /// </summary>
    public class ServiceRatesManager : CookieBase<ProviderRateModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Rows read by RowsCount and GetCellText. The caller assigns this list, and while it is
        /// null those members throw NullReferenceException.
        /// </summary>
        public List<ProviderRateModel> ForExport;
        /// <summary>
        /// Header text for each export column index. GetColumnName indexes it directly, so a column
        /// outside 0..8 throws IndexOutOfRangeException.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Description", "ID", "Rate", "Currency name", "Rate date", "Rounding", "Digits after point", "Rate plane", "Charger text" };
        public ExportTo Format { get; set; }
        /// <summary>
        /// Created on first use by GetTableStyle or GetCellStyle, so a manager that never exports
        /// never builds a style object.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public ServiceRatesManager() : base("ServiceRates")
        {
        }

        public override void InitColumns()
        {
            // True entries start switched on: description, rate, currency name and date, four of
            // the nine. The key order follows ColumnHeaders.
            Columns = new Dictionary<string, bool>()
            {
                { "desc", true },
                { "id", false },
                { "rate", true },
                { "currName", true },
                { "date", true },
                { "round", false },
                { "digits", false },
                { "plane", false },
                { "text", false }
            };
        }

        public override List<ProviderRateModel> Sort(List<ProviderRateModel> list)
        {
            // Each key orders by a fixed member: "Code" by Settings.Rate, "CategoryID" by
            // CurrencyID, "CallType" by RecDate, "Latitude" by RoundTo, "Longitude" by
            // RoundCostTo, "Rate" by RatePlaneID and "FromDate" by AccountDescription. IsAsc picks
            // the direction.
            switch (SortColumnName)
            {
                case nameof(ProviderRateModel.Description):
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Description).ToList();
                    }
                    return list.OrderBy((item) => item.Description).ToList();

                case nameof(ProviderRateModel.ID):
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.ID).ToList();
                    }
                    return list.OrderBy((item) => item.ID).ToList();

                case "Code":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Settings.Rate).ToList();
                    }
                    return list.OrderBy((item) => item.Settings.Rate).ToList();

                case "CategoryID":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Settings.CurrencyID).ToList();
                    }
                    return list.OrderBy((item) => item.Settings.CurrencyID).ToList();

                case "CallType":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Settings.RecDate).ToList();
                    }
                    return list.OrderBy((item) => item.Settings.RecDate).ToList();

                case "Latitude":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Settings.RoundTo).ToList();
                    }
                    return list.OrderBy((item) => item.Settings.RoundTo).ToList();

                case "Longitude":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Settings.RoundCostTo).ToList();
                    }
                    return list.OrderBy((item) => item.Settings.RoundCostTo).ToList();

                case "Rate":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.RatePlaneID).ToList();
                    }
                    return list.OrderBy((item) => item.RatePlaneID).ToList();

                case "FromDate":
                    if (!this.IsAsc)
                    {
                        return list.OrderByDescending((item) => item.Settings.AccountDescription).ToList();
                    }
                    return list.OrderBy((item) => item.Settings.AccountDescription).ToList();
                // Any other name, including null, falls through, and the input list itself is
                // returned unsorted. Every matched case returns a new list instead.
                default:
                    break;
            }
            return list;
        }

        /// <summary>
        /// Creates the tarif, then writes every pending settings entry in the store under
        /// store.PlaneID, each with its modifiers and stages. Returns the new tarif ID.
        /// </summary>
        public int AddRate(ProviderRateModel rate, ServiceRateSettingsModel store)
        {
            int id = 0;
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tarifs = Tarifs.Instance(connection);
                var ts = TarifSettings.Instance(connection);
                var tm = new TarifModifiers(connection);
                var tstages = new TarifStages(connection);

                // The tarif row is created first because its ID is the parent of every settings
                // row added below and is the value returned.
                id = tarifs.Add(rate.Description, null);

                // Entries marked IsForDelete are simply skipped, since nothing for this tarif
                // exists yet.
                foreach (var item in store.SettingsPool)
                {
                    if (!item.IsForDelete)
                    {
                        // ts.Add creates the settings row with only plane, tarif and date. Details
                        // reloads it so the remaining fields can be filled in and written with one
                        // Save.
                        var tsid = ts.Add(store.PlaneID, id, item.RecDate);
                        var tsetting = ts.Details(tsid);
                        // The pool is looked up by the settings entry's own ID, not by tsid. The
                        // IsCommon entry carries the rate and minimum cost of the settings row
                        // itself. It is removed before the loop below turns each remaining
                        // modifier into a TarifModifiers row, so after the call the store no
                        // longer holds it.
                        var tmain = store.ModifiersPool[item.ID].ModifiersPool.FirstOrDefault((x) => x.IsCommon);
                        store.ModifiersPool[item.ID].ModifiersPool.Remove(tmain);

                        tsetting.Tarif = tmain.Rate;
                        tsetting.MinimumCost = tmain.MinimumCost;
                        item.CopyToTarifSetting(ref tsetting);
                        ts.Save(tsetting);

                        foreach (var tm_item in store.ModifiersPool[item.ID].ModifiersPool)
                        {
                            if (!tm_item.ForDelete)
                            {
                                // Modifiers and stages attach to tsid, so they can only be written
                                // once the settings row exists.
                                tm.Add(tm_item.ToTarifModifier(tsid));
                            }
                        }

                        foreach (var ts_item in store.ModifiersPool[item.ID].StagesPool)
                        {
                            if (!ts_item.ForDelete)
                            {
                                tstages.Add(ts_item.ToTarifStage(tsid));
                            }
                        }
                    }
                }
            }
            return id;
        }

        /// <summary>
        /// Renames the tarif, then applies the store. Settings marked IsForDelete are deleted by
        /// ID, settings flagged IsFromDB are reloaded and updated, and the rest are added under
        /// rate.ID and store.PlaneID. Returns the result of the tarif Save; when it is false, no
        /// settings, modifiers or stages are touched.
        /// </summary>
        public bool EditRate(ProviderRateModel rate, ServiceRateSettingsModel store)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tarifs = Tarifs.Instance(connection);
                var ts = TarifSettings.Instance(connection);
                var tm = new TarifModifiers(connection);
                var tstages = new TarifStages(connection);

                var db_rate = tarifs.Details(rate.ID);
                db_rate.Name = rate.Description;

                bool result = tarifs.Save(db_rate);

                if (result)
                {
                    foreach (var item in store.SettingsPool)
                    {
                        if (item.IsForDelete)
                        {
                            // This branch deletes only the settings row; its pooled modifiers and
                            // stages are not visited.
                            ts.Delete(item.ID);
                        }
                        else
                        {
                            // id is the database settings ID that modifiers and stages attach to:
                            // either the existing one or the one just created.
                            int id;
                            TarifSetting tsetting;
                            if (item.IsFromDB)
                            {
                                tsetting = ts.Details(item.ID);
                                id = item.ID;
                            }
                            else
                            {
                                // For a new entry, item.ID serves only as the pool key. The pool
                                // is still read with item.ID below, while the rows attach to the
                                // new id.
                                id = ts.Add(store.PlaneID, rate.ID, item.RecDate);
                                tsetting = ts.Details(id);
                            }

                            // As in AddRate, the common entry is taken out so its values go onto
                            // the settings row, and the loop below sees only the other modifiers.
                            var tmain = store.ModifiersPool[item.ID].ModifiersPool.FirstOrDefault((x) => x.IsCommon);
                            store.ModifiersPool[item.ID].ModifiersPool.Remove(tmain);

                            tsetting.Tarif = tmain.Rate;
                            tsetting.MinimumCost = tmain.MinimumCost;
                            item.CopyToTarifSetting(ref tsetting);

                            ts.Save(tsetting);

                            foreach (var tm_item in store.ModifiersPool[item.ID].ModifiersPool)
                            {
                                // Modifiers and stages follow one rule: rows from the database are
                                // deleted or updated according to ForDelete, and every other entry
                                // not marked for delete is added under `id`.
                                if (tm_item.ForDelete && tm_item.IsFromDB)
                                {
                                    tm.Delete(tm_item.ID);
                                }
                                else if (!tm_item.ForDelete && tm_item.IsFromDB)
                                {
                                    // Existing modifiers are reloaded and overwritten rather than
                                    // recreated, so they keep their database ID.
                                    var temp = tm.Details(tm_item.ID);
                                    tm_item.CopyToTarifModifier(ref temp, id);
                                    tm.Save(temp);
                                }
                                else if (!tm_item.ForDelete)
                                {
                                    tm.Add(tm_item.ToTarifModifier(id));
                                }
                            }

                            foreach (var ts_item in store.ModifiersPool[item.ID].StagesPool)
                            {
                                if (ts_item.ForDelete && ts_item.IsFromDB)
                                {
                                    tstages.Delete(ts_item.ID);
                                }
                                else if (!ts_item.ForDelete && ts_item.IsFromDB)
                                {
                                    var temp = tstages.Details(ts_item.ID);
                                    ts_item.CopyToTarifStage(ref temp, id);
                                    tstages.Save(temp);
                                }
                                else if (!ts_item.ForDelete)
                                {
                                    tstages.Add(ts_item.ToTarifStage(id));
                                }
                            }
                        }
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Applies one set of field values to several settings rows. model.IDs is parsed into
        /// settings IDs; if any parsed value is 0, false is returned before a connection opens and
        /// no row changes. Otherwise each row is read, overwritten from the model and saved.
        /// </summary>
        public bool MultiEditRate(ProviderRateMultiEditModel model)
        {
            var list = ProviderRatesManager.StringToList(model.IDs);
            if (list.Contains(0))
            {
                return false;
            }
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tsetting = TarifSettings.Instance(connection);
                foreach (var item in list)
                {
                    var temp = tsetting.Details(item);
                    model.CopyToTarifSetting(ref temp);
                    // A currency ID of 0 matches the empty entry that LoadCurrencies offers, so
                    // the main currency is put in its place. GetMainCurrencyID opens a second
                    // connection while this one is still open.
                    if (temp.CurrencyID == 0)
                    {
                        temp.CurrencyID = this.GetMainCurrencyID();
                    }

                    tsetting.Save(temp);
                }
            }
            return true;
        }

        /// <summary>
        /// Builds the rate model for tarif id and fills store, passed by ref, with that tarif's
        /// settings for store.PlaneID in RecDate order. For each setting, ModifiersPool gets a
        /// processor keyed by the setting ID, holding the common entry and then the setting's
        /// modifiers and stages.
        /// </summary>
        public ProviderRateModel LoadRate(int id, ref ServiceRateSettingsModel store)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var dbRates = Tarifs.Instance(connection);
                var tarifs = TarifSettings.Instance(connection);
                var tmodifiers = new TarifModifiers(connection);
                var tstages = new TarifStages(connection);

                var dbTariff = dbRates.Details(id);
                // A null ProviderID becomes 0. RatePlaneID comes from the store, not from the
                // database row.
                var tariff = new ProviderRateModel()
                {
                    ID = dbTariff.ID,
                    Description = dbTariff.Name,
                    ProviderID = dbTariff.ProviderID ?? 0,
                    RatePlaneID = store.PlaneID
                };

                tarifs.Load(store.PlaneID, tariff.ID);
                foreach (var item in tarifs.Load(store.PlaneID, tariff.ID).OrderBy((x) => x.RecDate))
                {
                    // A missing RecDate is shown as the current time, so the entry always carries
                    // a date.
                    store.SettingsPool.Add(new ProviderRateSettingsModel()
                    {
                        ID = item.ID,
                        Rate = item.Tarif,
                        CurrencyID = item.CurrencyID,
                        RecDate = (item.RecDate == null) ? DateTime.Now : (DateTime)item.RecDate,
                        RoundTo = (int)item.RoundTo,
                        RoundDurationDown = item.RoundDurationDown,
                        MininmumDuration = item.MinimumDuration,
                        RoundCostTo = (int)item.RoundCostTo,
                        RoundCostDown = item.RoundCostDown,
                        FreeSeconds = (int)item.FreeSeconds,
                        SubstractSeconds = (int)item.SubstractSeconds,
                        ConnectionCostLessThen = item.ConnectionCostBound,
                        ThenConnFee = item.ConnectionCostBefore,
                        ElseConnFee = item.ConnectionCostAfter,
                        SingleCall = item.IsSingleCallStages,
                        EnableAccountingMode = item.UseAccounts,
                        EverySub = item.AccountsDNs,
                        AccountDescription = item.AccountsDescription
                    });

                    // The entry flagged IsCommon holds the setting's own rate and minimum cost. It
                    // is what AddRate and EditRate search for and remove before writing modifiers.
                    var mp = new ProviderRatesModifiersProcessor();
                    // Commom rates within settings
                    mp.Add(new ProviderRateModifierModel()
                    {
                        ID = -9999,
                        IsCommon = true,
                        Rate = item.Tarif,
                        MinimumCost = item.MinimumCost,
                    });
                    store.ModifiersPool.Add(item.ID, mp);

                    var tmod = tmodifiers.Load(item.ID);
                    foreach (var tm_item in tmod)
                    {
                        // Each loaded modifier keeps its database ID and is linked through RateID
                        // to the setting it belongs to.
                        store.ModifiersPool[item.ID].Add(new ProviderRateModifierModel()
                        {
                            ID = tm_item.ID,
                            DayType = tm_item.DayType,
                            Rate = tm_item.Tarif,
                            RateID = item.ID,
                            FromHour = tm_item.TimeFrom,
                            ToHour = tm_item.TimeTo,
                            MinimumCost = tm_item.MinimumCost
                        });
                    }

                    var trstages = tstages.Load(item.ID);
                    foreach (var ts_item in trstages)
                    {
                        store.ModifiersPool[item.ID].StagesPool.Add(new ProviderRateStageModel()
                        {
                            ID = ts_item.ID,
                            Quantity = (int)ts_item.MaxAmount,
                            Factor = (decimal)ts_item.ScaleFactor,
                        });
                    }
                }

                return tariff;
            }
        }

        /// <summary>
        /// Opens a separate connection on every call, so a caller in a loop pays one connection per
        /// lookup.
        /// </summary>
        public int GetMainCurrencyID()
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                return CurrencyNames.Instance(connection).GetMainCurrency();
            }
        }

        /// <summary>
        /// Copies each listed tarif from fromPlane to toPlane. Returns false only for an empty ID
        /// list; otherwise it returns true, even when CopyToPlane reports nothing copied for any
        /// ID.
        /// </summary>
        public bool CopyTo(string ids, int toPlane, int fromPlane)
        {
            var list = ProviderRatesManager.StringToList(ids);
            if (list.Count == 0)
            {
                return false;
            }
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tarifs = Tarifs.Instance(connection);
                foreach (var item in list)
                {
                    // Only when CopyToPlane reports more than zero rows is CopyTo applied from the
                    // fromPlane view of the tarif onto its Details.
                    if (tarifs.CopyToPlane(item, fromPlane, toPlane) > 0)
                    {
                        tarifs.DetailsView2(item, fromPlane).CopyTo(tarifs.Details(item));
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Calls Tarifs.MultiplyRates once per parsed ID with the same plane and factor; even a
        /// factor of 1 issues one call per ID. Returns false only for an empty ID list.
        /// </summary>
        public bool MultiplyRates(decimal factor, int plane, string ids)
        {
            var list = ProviderRatesManager.StringToList(ids);
            if (list.Count == 0)
            {
                return false;
            }
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tarifs = Tarifs.Instance(connection);
                foreach (var item in list)
                {
                    tarifs.MultiplyRates(item, plane, factor);
                }
            }
            return true;
        }

        /// <summary>
        /// ids are tarif IDs looked up in the given rates list, and the Settings.ID of the first
        /// match is deleted. For example, a rate with ID 7 and Settings.ID 31 plus ids "7" deletes
        /// settings row 31. IDs absent from rates are skipped silently, and the result is true
        /// whenever the list was not empty.
        /// </summary>
        public bool CleanRates(List<ProviderRateModel> rates, string ids)
        {
            var list = ProviderRatesManager.StringToList(ids);
            if (list.Count == 0)
            {
                return false;
            }
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tsetting = TarifSettings.Instance(connection);
                foreach (var item in list)
                {
                    var ts = rates.FirstOrDefault((x) => x.ID == item);
                    if (ts != null)
                    {
                        tsetting.Delete(ts.Settings.ID);
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Passes each parsed ID to Tarifs.Delete. The return value says only whether the list was
        /// non-empty.
        /// </summary>
        public bool DeletePlane(string ids)
        {
            var list = ProviderRatesManager.StringToList(ids);
            if (list.Count == 0)
            {
                return false;
            }
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tarifs = Tarifs.Instance(connection);
                foreach (var item in list)
                {
                    tarifs.Delete(item);
                }
            }
            return true;
        }

        /// <summary>
        /// id goes in as the second argument of DeleteTarifSettingsByPlane and each parsed ID as
        /// the first, one call per ID.
        /// </summary>
        public bool DeleteRate(int id, string ids)
        {
            var list = ProviderRatesManager.StringToList(ids);
            if (list.Count == 0)
            {
                return false;
            }
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var tarifs = Tarifs.Instance(connection);
                foreach (var item in list)
                {
                    tarifs.DeleteTarifSettingsByPlane(item, id);
                }
            }
            return true;
        }

        /// <summary>
        /// Maps plane ID to name. Dictionary.Add throws ArgumentException if two planes share an
        /// ID.
        /// </summary>
        public Dictionary<int, string> LoadRatePlans()
        {
            var item = new Dictionary<int, string>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var name in Planes.Instance(connection).Load())
                {
                    item.Add(name.ID, name.Name);
                }
            }
            return item;
        }

        public Dictionary<int, string> LoadCurrencies()
        {
            // Key 0 with an empty name is the no-currency choice, so a stored currency with ID 0
            // would make Add throw. The other entries read as name, a dash and description.
            var item = new Dictionary<int, string>()
            {
                { 0, string.Empty },
            };
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var name in CurrencyNames.Instance(connection).Load())
                {
                    item.Add(name.ID, name.Name + " - " + name.Description);
                }
            }
            return item;
        }

        /// <summary>
        /// Reads the plane's rate view in one call and maps each row. Nullable columns fall back to
        /// 0, false or a fixed early date, so a row without a settings record gets Settings.ID 0.
        /// loadAll is passed through to DetailsView unchanged.
        /// </summary>
        public List<ProviderRateModel> LoadRates(int planeId, Boolean loadAll = false)
        {
            var item = new List<ProviderRateModel>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                item = Tarifs.Instance(connection).DetailsView(null, planeId, loadAll).Select((r) => new ProviderRateModel()
                {
                    ID = r.ID,
                    Description = r.Name,
                    RatePlaneID = r.PlaneID ?? 0,
                    Settings = new ProviderRateSettingsModel
                    {
                        ID = r.TarifSettingID ?? 0,
                        Rate = r.Tarif ?? 0,
                        RecDate = r.RecDate ?? new DateTime(1900, 1, 1),
                        CurrencyID = r.CurrencyID ?? 0,
                        AccountDescription = r.AccountsDescription,
                        RoundTo = r.RoundTo ?? 0,
                        RoundCostTo = r.RoundCostTo ?? 0,
                        FreeSeconds = r.FreeSeconds ?? 0,
                        SubstractSeconds = r.SubstractSeconds??0,
                        RoundDurationDown = r.RoundDurationDown ?? false
                    }
                }).ToList();
            }
            return item;
        }

        /// <summary>
        /// Returns every rate when Search is null, empty or whitespace. Otherwise a rate is kept if
        /// the lower-cased text occurs in its description, account description, rate or RoundTo
        /// value, with both numbers formatted in the current culture. For example, "5" keeps a rate
        /// of 2.5 and one with RoundTo 15. The order of Rates is preserved.
        /// </summary>
        public List<ProviderRateModel> Search(List<ProviderRateModel> Rates, String Search)
        {
            List<ProviderRateModel> searchRates = new List<ProviderRateModel>();
            foreach (var rate in Rates)
            {
                bool sameName = false;
                bool sameAccountDescription = false;
                bool sameTarif = false;
                bool sameRound = false;
                if (String.IsNullOrWhiteSpace(Search))
                {
                    sameName = true;
                }
                else
                {
                    sameName = rate?.Description?.ToLower()?.Contains(Search.ToLower()) ?? false;
                    sameAccountDescription = rate.Settings.AccountDescription?.ToLower()?.Contains(Search.ToLower()) ?? false;
                    sameTarif = rate.Settings.Rate.ToString().ToLower().Contains(Search.ToLower());
                    sameRound = rate.Settings.RoundTo.ToString().ToLower().Contains(Search.ToLower());
                }
                if (sameName || sameTarif || sameAccountDescription || sameRound)
                {
                    searchRates.Add(rate);
                }
            }

            return searchRates;
        }

        #region ITariscopeExportTable

        /// <summary>
        /// Fixed at 9, matching ColumnHeaders and the cases of GetCellText.
        /// </summary>
        public int ColumnsCount
        {
            get
            {
                return 9;
            }
        }

        public int RowsCount
        {
            get
            {
                return this.ForExport.Count;
            }
        }

        /// <summary>
        /// Types follow the value shown in each column: ID, currency ID, the two rounding values
        /// and plane ID are int, the rate is decimal and the date is DateTime. Unknown indexes fall
        /// back to string, and row is not used.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0:
                case 8:
                    return typeof(string);
                case 1:
                case 3:
                case 5:
                case 6:
                case 7:
                    return typeof(int);
                case 2:
                    return typeof(decimal);
                case 4:
                    return typeof(DateTime);
                default:
                    break;
            }

            return typeof(string);
        }

        public string GetColumnName(int column)
        {
            return this.ColumnHeaders[column];
        }

        /// <summary>
        /// Outside Excel every column is 200 wide. For Excel, 800 is shared among the visible
        /// columns: four visible columns get 800 / 4 = 200 each, and three get 266 by integer
        /// division. With none visible, the division throws DivideByZeroException.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            if (this.Format != ExportTo.Excel)
            {
                return 200;
            }
            return 800 / this.GetTableColumns().Count((x => x));
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        /// <summary>
        /// Indexes the GetTableColumns result by position, so its order must match ColumnHeaders.
        /// </summary>
        public bool GetColumnVisible(int column)
        {
            var cols = this.GetTableColumns();

            return cols[column];
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        /// <summary>
        /// Numbers and the date use ToString with the current culture, and null text fields become
        /// empty strings. Column 3 shows the currency ID, not the currency name.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            ProviderRateModel item = this.ForExport[row];
            switch (column)
            {
                case 0:
                    return item.Description ?? string.Empty;
                case 1:
                    return $"{item.ID}";
                case 2:
                    return item.Settings.Rate.ToString();
                case 3:
                    return item.Settings.CurrencyID.ToString();
                case 4:
                    return item.Settings.RecDate.ToString() ?? string.Empty;
                case 5:
                    return item.Settings.RoundTo.ToString();
                case 6:
                    return item.Settings.RoundCostTo.ToString();
                case 7:
                    return item.RatePlaneID.ToString();
                case 8:
                    return item.Settings.AccountDescription ?? string.Empty;
                default:
                    return string.Empty;
            }
        }

        public ExportStyle GetTableStyle()
        {
            return this.Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 stands for the header row and gets the head style; every other row, in any
        /// column, gets the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row == -1)
            {
                return this.Style.Value.GetHeadStyle();
            }
            return this.Style.Value.GetRegularStyle();
        }
        #endregion
    }
}
