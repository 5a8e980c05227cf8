/*
 * Runs a telephone-code import on its own thread. Each row of ImportTable is mapped through
 * FieldMatchList into named string fields. Comma-separated codes are split and kept only if
 * numeric, then the sorted list is written to the database. Codes that don't exist yet are
 * created. When ImportOnlyCodes is off and both a default provider and a default plan are set,
 * each code also gets a category and a tariff with a dated setting, and is then linked to the
 * provider's incoming or outgoing side. All properties must be set before Start, because results
 * reach the caller only through the Processing and Completed events raised on the worker thread.
 */
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Strings;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public class TelephoneCodesImportEngine
    {

        /// <summary>
        /// Raised after each entry of the sorted code list, with the share handled so far as an
        /// integer percent.
        /// </summary>
        public event TelephoneCodesImportProcessingEventHandler Processing;
        /// <summary>
        /// Raised at the end of the worker. On success it carries IsSuccess true and the three
        /// counters; on failure it carries zeros and the exception message.
        /// </summary>
        public event TelephoneCodesImportCompleteEventHandler Completed;

        /// <summary>
        /// Keyed by destination field name and passed to modImportHelpers.ConvertRow. The worker
        /// then reads keys such as Code, Name and RateDT from the converted row, and a missing key
        /// throws, which ends the run through the failure path.
        /// </summary>
        public Dictionary<string, FieldMatch> FieldMatchList { get; set; }
        /// <summary>
        /// Read without a check by the worker, so it must be set before Start.
        /// </summary>
        public DataTable ImportTable { get; set; }
        public string FilePath { get; set; }
        /// <summary>
        /// When true, only the codes are created: no categories, tariffs, settings or links are
        /// written.
        /// </summary>
        public bool ImportOnlyCodes { get; set; }
        /// <summary>
        /// Matters only for tariffs whose name already exists. When true, such a tariff gets a new
        /// dated setting unless the plan already has one with the same date.
        /// </summary>
        public bool UpdateCodes { get; set; }
        /// <summary>
        /// Provider id to load. A value of 0 or less leaves an empty CallProvider and also turns
        /// off all rate work, since the rate branch needs a value above 0.
        /// </summary>
        public int DefaultProvider { get; set; }
        public int DefaultPlan { get; set; }
        public int Currency { get; set; }
        /// <summary>
        /// True stores RoundTo 60 and false stores 1 on every tariff setting this run creates.
        /// </summary>
        public bool Rounding { get; set; }
        public string Description { get; set; }

        /// <summary>
        /// Counters reported by Completed; Start resets them and the worker increments them.
        /// </summary>
        private int NewCodes { get; set; }
        private int NewRates { get; set; }
        private int NewCategories { get; set; }

        /// <summary>
        /// Resets the counters and starts the worker thread, returning at once. The worker copies
        /// the caller's culture and UI culture, so resource strings and culture-dependent date parsing follow
        /// the caller's culture.
        /// </summary>
        public void Start()
        {

            this.NewCodes = 0;
            this.NewRates = 0;
            this.NewCategories = 0;

            // The thread object isn't kept, so the caller learns of progress and the end only
            // through the two events.
            var Importator = new Thread(StartThread)
            {
                CurrentCulture = Thread.CurrentThread.CurrentCulture,
                CurrentUICulture = Thread.CurrentThread.CurrentUICulture
            };
            Importator.Start();

        }

        /// <summary>
        /// The whole run sits in one try, so any exception ends the import and is reported as a
        /// failed Completed. Writes made before the failure are not undone here.
        /// </summary>
        private void StartThread()
        {

            try
            {
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    var telephoneCodes = DAL.TelephoneCodes.Instance(connection);
                    var categories = DAL.Categories.Instance(connection);
                    var tarifs = DAL.Tarifs.Instance(connection);
                    var tarifSettings = DAL.TarifSettings.Instance(connection);
                    // Category and tariff names are cached by id so the name lookups below need no
                    // queries. Entries created during the run are added to the same maps, so later
                    // rows reuse them.
                    Dictionary<int, string> categoriesList = categories.Load().ToDictionary(x => x.ID, y => y.Name);
                    // Without a default provider an empty CallProvider is used, and its provider
                    // ids are whatever its constructor sets.
                    CallProvider provider = DefaultProvider > 0 ? CallProviders.Instance(connection).Details(DefaultProvider) : new CallProvider(); //load or create
                    // Tariffs of the outgoing and incoming provider are merged into one map. An id
                    // present on both sides is kept once.
                    Dictionary<int, string> tarifsList = tarifs.Load(provider.OutgoingProviderID).ToDictionary(x => x.ID, y => y.Name);
                    foreach (var tarif in tarifs.Load(provider.IncomingProviderID))
                    {
                        if (!tarifsList.ContainsKey(tarif.ID))
                            tarifsList.Add(tarif.ID, tarif.Name);
                    }


                    int showFlag = 0;
                    List<CodeToImportModel> source = new List<CodeToImportModel>();
                    foreach (DataRow row in ImportTable.Rows)
                    {
                        Dictionary<string, string> convertedModel = modImportHelpers.ConvertRow(row, FieldMatchList);
                        // Rows whose code is blank are skipped completely.
                        if (!string.IsNullOrWhiteSpace(convertedModel["Code"]))
                        {
                            List<string> codes = new List<string>();

                            string mixedCode = convertedModel["Code"];
                            // Splits a cell such as "380, 381,382" into 380, 381 and 382. An empty
                            // piece, as from ",,", is dropped later because it fails to parse.
                            while (mixedCode.Contains(","))
                            {
                                codes.Add(mixedCode.Substring(0, mixedCode.IndexOf(",")));
                                mixedCode = mixedCode.Substring(mixedCode.IndexOf(",") + 1).Trim();
                            }
                            codes.Add(mixedCode);


                            foreach (var code in codes.Select(x => x.Trim()))
                            {
                                ulong userCode;
                                // Only pieces that parse as an unsigned 64-bit integer are kept,
                                // so codes containing "+", inner spaces or letters are dropped
                                // without notice. Each kept code gets its own copy of the row's
                                // other fields.
                                if (ulong.TryParse(code, out userCode))
                                {
                                    source.Add(new CodeToImportModel()
                                    {
                                        Code = code,
                                        Name = convertedModel["Name"],
                                        RateName = convertedModel["RateName"],
                                        RatePerMin = convertedModel["RatePerMin"],
                                        Plan = convertedModel["Plan"],
                                        Provider = convertedModel["Provider"],
                                        CallType = convertedModel["CallType"],
                                        Category = convertedModel["Category"],
                                        FromDate = convertedModel["FromDate"],
                                        ToDate = convertedModel["ToDate"],
                                        RateDir = convertedModel["RateDir"],
                                        RateFromDate = convertedModel["RateDT"],
                                    });
                                }
                            }

                        }
                    }

                    // The order comes from CodeToImportModel's default comparer.
                    source.Sort();


                    foreach (var code in source)
                    {
                        // An existing code is reused by its id; 0 means not found and leads to
                        // creation.
                        int codeId = telephoneCodes.GetCode(code.Code.ToString())?.ID ?? 0;
                        if (codeId == 0)
                        {
                            // A blank name falls back to the code text, so code 380 is named
                            // "380".
                            if (string.IsNullOrWhiteSpace(code.Name))
                                code.Name = code.Code.ToString();

                            DateTime fromDate;
                            // Dates are parsed with the thread culture copied in Start. Empty or
                            // unparsable values fall back to the fixed defaults below, which give
                            // a very wide validity range.
                            if (!DateTime.TryParse(code.FromDate, out fromDate))
                                fromDate = new DateTime(1900, 1, 1);
                            DateTime toDate;
                            if (!DateTime.TryParse(code.ToDate, out toDate))
                                toDate = new DateTime(3000, 1, 1);

                            codeId = telephoneCodes.AddCode(-1, code.Name, code.Code.ToString(), fromDate, toDate, null);
                            // NewCodes counts only codes created here, not codes that already
                            // existed.
                            NewCodes++;

                        }

                        // Rate work needs both defaults and a valid code id; otherwise the code is
                        // only made sure to exist.
                        if (!ImportOnlyCodes && DefaultProvider > 0 && DefaultPlan > 0 && codeId > 0)
                        {
                            decimal ratePerMin;

                            // If the rate doesn't parse as a decimal, the category, tariff and
                            // link steps are skipped for this code, but the code itself stays
                            // created.
                            if (decimal.TryParse(code.RatePerMin, out ratePerMin))
                            {
                                // Category
                                int categoryId = 1;
                                if (categoriesList.ContainsValue(code.Category))
                                    categoryId = categoriesList.FirstOrDefault(x => x.Value == code.Category).Key;
                                else if (!string.IsNullOrWhiteSpace(code.Category))
                                {
                                    categoryId = categories.Add(code.Category, string.Empty, CategoryType.Custom);
                                    categoriesList.Add(categoryId, code.Category);
                                    NewCategories++;
                                }

                                //Check inbound/outbound
                                int rateDir;
                                // A failed parse leaves 0, so any value that isn't a positive
                                // integer counts as outgoing. rateDir > 0 picks the incoming
                                // provider below.
                                int.TryParse(code.RateDir, out rateDir);

                                //Tarif
                                if (string.IsNullOrWhiteSpace(code.RateName))
                                {
                                    // An unnamed rate is named after its price with the current
                                    // culture, e.g. 0.5 becomes "0.5" or "0,5" plus the localized
                                    // per-minute text, so codes with equal prices share one
                                    // tariff.
                                    code.RateName = $"{ratePerMin} {Resource.PerMin}";
                                    code.RatePerMin = ratePerMin.ToString();
                                }
                                int tarifId = 1;


                                //Search by the same name in current provider and add it to current plan
                                int tarifSettingNo;
                                // Tariffs are looked up by name across both provider sides, and
                                // the first id with that name is used.
                                if (tarifsList.ContainsValue(code.RateName))
                                {
                                    tarifId = tarifsList.FirstOrDefault(x => x.Value == code.RateName).Key;

                                    // An existing tariff gets a new setting only when UpdateCodes
                                    // is set; otherwise the code is just linked to it.
                                    if (UpdateCodes)
                                    {
                                        DateTime tarifDT;
                                        // Here a missing or unparsable date defaults to now,
                                        // unlike new tariffs, which use a fixed early date.
                                        if (!DateTime.TryParse(code.RateFromDate, CultureInfo.CurrentCulture, DateTimeStyles.None, out tarifDT))
                                            tarifDT = DateTime.Now;

                                        // Errors in this block are caught and ignored, so the code
                                        // is still linked and NewRates is not counted.
                                        try
                                        {
                                            bool canSave = true;
                                            // The setting is skipped if the plan already holds one
                                            // for this tariff with exactly the same date.
                                            // Re-importing a file with the same rate date
                                            // therefore adds nothing, but dates taken from now
                                            // rarely match.
                                            foreach (var settingsItem in tarifSettings.Load(DefaultPlan, tarifId, null))
                                                if (settingsItem.RecDate == tarifDT)
                                                {
                                                    canSave = false;
                                                    break;
                                                }

                                            if (canSave)
                                            {
                                                tarifSettingNo = tarifSettings.Add(DefaultPlan, tarifId, tarifDT);
                                                // Add creates only the dated row. Its price,
                                                // rounding, currency and description are filled in
                                                // on the Details object and written back by Save.
                                                var tarifSetting = tarifSettings.Details(tarifSettingNo);
                                                tarifSetting.Tarif = ratePerMin;
                                                if (Rounding)
                                                    tarifSetting.RoundTo = 60;
                                                else
                                                    tarifSetting.RoundTo = 1;
                                                tarifSetting.CurrencyID = this.Currency;
                                                tarifSetting.AccountsDescription = this.Description;
                                                tarifSettings.Save(tarifSetting);
                                                NewRates++;
                                            }
                                        }
                                        catch (Exception)
                                        {
                                        }
                                    }
                                }
                                else
                                {
                                    // A new tariff is created under the provider side chosen by
                                    // rateDir. It is cached by name, so later codes with the same
                                    // rate name reuse it.
                                    tarifId = tarifs.Add(code.RateName, rateDir > 0 ? provider.IncomingProviderID : provider.OutgoingProviderID);
                                    tarifsList.Add(tarifId, code.RateName);

                                    DateTime tarifDT;
                                    // A missing date falls back to the fixed early default rather
                                    // than to now.
                                    if (!DateTime.TryParse(code.RateFromDate, CultureInfo.CurrentCulture, DateTimeStyles.None, out tarifDT))
                                        tarifDT = new DateTime(1900, 1, 1);

                                    tarifSettingNo = tarifSettings.Add(DefaultPlan, tarifId, tarifDT);
                                    var tarifSetting = tarifSettings.Details(tarifSettingNo);
                                    tarifSetting.Tarif = ratePerMin;
                                    tarifSetting.CurrencyID = this.Currency;
                                    if (Rounding)
                                        tarifSetting.RoundTo = 60;
                                    else
                                        tarifSetting.RoundTo = 1;

                                    tarifSetting.AccountsDescription = this.Description;

                                    tarifSettings.Save(tarifSetting);
                                    NewRates++;

                                }

                                // The call type defaults to -1, and a blank value or "-1" keeps
                                // it. A non-numeric value ends as 0, because TryParse writes 0 on
                                // failure.
                                int callType = -1;
                                if (code.CallType != "-1" && !string.IsNullOrWhiteSpace(code.CallType))
                                    int.TryParse(code.CallType, out callType);

                                // Links the code to the tariff, category and call type on the
                                // provider side chosen by rateDir.
                                telephoneCodes.SaveTarif(codeId, rateDir > 0 ? provider.IncomingProviderID : provider.OutgoingProviderID, tarifId, categoryId, callType, false);


                            }
                        }

                        // Fires after every code, whether or not it was written. Integer division
                        // truncates: 4 codes give 25, 50, 75, 100, and 3 codes give 33, 66, 100.
                        Processing?.Invoke(new TelephoneCodesImportProcessingEventArgs(++showFlag * 100 / source.Count));

                    }
                }

                // With an empty code list no progress event fires and the counts are zero.
                Completed?.Invoke(new TelephoneCodesImportCompleteEventArgs(IsSuccess: true, NewCodes, NewCategories, NewRates, ""));
            }
            catch (Exception ex)
            {
                // A failure reports zero counts even if some codes were already saved.
                Completed?.Invoke(new TelephoneCodesImportCompleteEventArgs(false, 0, 0, 0, ex.Message));
            }
        }
    }
}
