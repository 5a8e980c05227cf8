/*
 * Builds an export snapshot of one call provider's configuration and can serialize it to JSON. The
 * snapshot holds the name and description, incoming and outgoing days, shared categories, plans
 * and currencies, and per-direction tariffs, settings, modifiers, stages, networks and codes. Each
 * exported record is wrapped with a freshly generated Guid, and references between records are
 * stored as those Guids instead of database IDs. Get therefore has to load records in dependency
 * order, because later loaders search earlier lists for link Guids and append Guids to the link
 * lists of earlier wrappers. Codes are read in parallel by several threads, each on its own
 * connection.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Category = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Category;
using Code = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Code;
using Currency = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Currency;
using Day = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Day;
using IPNetwork = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.IPNetwork;
using Plan = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Plan;
using Tarif = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Tarif;
using TarifModifier = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.TarifModifier;
using TarifSetting = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.TarifSetting;
using TarifStage = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.TarifStage;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public class ExportProviderManager
    {
        /// <summary>
        /// Number of equal slices the code list is cut into in GetCodes; one more thread takes the
        /// remainder, so TASKS_COUNT + 1 threads run.
        /// </summary>
        private const int TASKS_COUNT = 8;

        /// <summary>
        /// Both category queries leave out rows whose CategoryID is 1 and group by CategoryID, so
        /// each category comes back once per query; {0} receives the call provider ID through
        /// String.Format.
        /// </summary>
        private const string GET_CATEGORIES_FROM_NETWORKS_QUERY = "select CategoryID FROM IPNetworks where CategoryID <> 1 and ProviderID = {0} group by CategoryID";
        private const string GET_CATEGORIES_FROM_CODES_QUERY = "select CategoryID FROM TelephoneCodeSettings where CategoryID <> 1 and CallProviderID = {0} group by CategoryID";

        /// <summary>
        /// Plans and currencies are found through the TarifSettings rows of tariffs owned by the
        /// provider, and grouping returns each ID once.
        /// </summary>
        private const string GET_PLANS_QUERY = "select PlaneID from TarifSettings where TarifID in ((select ID from Tarifs where ProviderID = {0})) group by PlaneID";
        private const string GET_CURRENCIES_QUERY = "select CurrencyID from TarifSettings where TarifID in ((select ID from Tarifs where ProviderID = {0})) group by CurrencyID";

        /// <summary>
        /// Provider whose configuration Get exports; it has to be set by the constructor or
        /// SetProviderID before Get is called.
        /// </summary>
        public int ProviderID { get; private set; }

        public ExportProviderManager() { }

        public ExportProviderManager(int ProviderID)
        {
            this.ProviderID = ProviderID;
        }

        public void SetProviderID(int ProviderID)
        {
            this.ProviderID = ProviderID;
        }

        public ProviderConfigurationModel Get()
        {
            ProviderConfigurationModel config = new();

            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();
            // The provider record carries separate IncomingProviderID and OutgoingProviderID
            // values, and each direction below is exported from its own ID.
            var pr = CallProviders.Instance(cn).Details(ProviderID);
            

            config.Name = pr.Name;
            config.Description = pr.Description;

            // Call days
            config.Incoming.Days.AddRange(GetDays(cn, pr.IncomingProviderID));
            config.Outgoing.Days.AddRange(GetDays(cn, pr.OutgoingProviderID));

            // Load wrapped categories
            config.Categories.AddRange(GetCategories(cn, pr.IncomingProviderID, config.Categories));
            // Passing config.Categories as Source makes this second call skip categories already
            // taken for the incoming side, so a category used by both directions is exported once
            // with a single Guid.
            config.Categories.AddRange(GetCategories(cn, pr.OutgoingProviderID, config.Categories));

            // Load wrapped plans
            config.Plans.AddRange(GetPlans(cn, pr.IncomingProviderID, config.Plans));
            // Same deduplication as categories: a plan shared by both directions keeps the Guid
            // assigned on the incoming pass.
            config.Plans.AddRange(GetPlans(cn, pr.OutgoingProviderID, config.Plans));

            // Load currencies
            config.Currencies.AddRange(GetCurrencies(cn, pr.IncomingProviderID, config.Currencies));
            config.Currencies.AddRange(GetCurrencies(cn, pr.OutgoingProviderID, config.Currencies));

            // Load tarifs
            config.Incoming.Tarifs.AddRange(GetTarifs(cn, pr.IncomingProviderID));
            // Tariffs are not shared between directions; each side gets its own wrappers and
            // Guids.
            config.Outgoing.Tarifs.AddRange(GetTarifs(cn, pr.OutgoingProviderID));

            // Load tarif settings
            config.Incoming.Settings.AddRange(GetSettings(cn, pr.IncomingProviderID, config.Incoming.Tarifs, config.Plans, config.Currencies));
            // Plans, currencies and this direction's tariffs must already be loaded, because
            // GetSettings resolves links from them and appends each new setting Guid to its
            // tariff's SettingLinks.
            config.Outgoing.Settings.AddRange(GetSettings(cn, pr.OutgoingProviderID, config.Outgoing.Tarifs, config.Plans, config.Currencies));

            // Load Modifiers
            config.Incoming.Modifiers.AddRange(GetModifiers(cn, config.Incoming.Settings));
            // Modifiers and stages are read per exported setting, so settings dropped by
            // GetSettings bring none of theirs along.
            config.Outgoing.Modifiers.AddRange(GetModifiers(cn, config.Outgoing.Settings));

            // Load Stages
            config.Incoming.Stages.AddRange(GetStages(cn, config.Incoming.Settings));
            config.Outgoing.Stages.AddRange(GetStages(cn, config.Outgoing.Settings));

            // Load Networks
            config.Incoming.Networks.AddRange(GetNetworks(cn, pr.IncomingProviderID, config.Categories, config.Incoming.Tarifs));
            // Categories and tariffs must be complete here, since networks store their Guids as
            // links.
            config.Outgoing.Networks.AddRange(GetNetworks(cn, pr.OutgoingProviderID, config.Categories, config.Outgoing.Tarifs));

            // Load Codes
            config.Incoming.Codes.AddRange(GetCodes(pr.IncomingProviderID, config.Incoming.Tarifs, config.Categories));
            // GetCodes opens its own connections and does not use cn.
            config.Outgoing.Codes.AddRange(GetCodes(pr.OutgoingProviderID, config.Outgoing.Tarifs, config.Categories));
            return config;
        }

        /// <summary>
        /// Rebuilds the whole model on every call; nothing is cached between calls.
        /// </summary>
        public string GetJSON()
        {
            var configModel = Get();
            return JsonConvert.SerializeObject(configModel);
        }

        /// <summary>
        /// Day wrappers hold only the loaded record and get no Guid, since no other record links to
        /// them.
        /// </summary>
        private List<Day> GetDays(SqlConnection cn, int CallProviderID)
        {
            var days = new List<Day>();
            foreach(var day in new DateModifiers(cn).Load(CallProviderID))
            {
                days.Add(new Day()
                {
                    Body = day
                });
            }
            return days;
        }

        /// <summary>
        /// Returns only categories not already present in Source, collected first from the
        /// provider's networks and then from its codes. The second loop also checks wt, so an ID
        /// found by both queries is added once. Example: networks yield 3 and 5, codes yield 5 and
        /// 7, and Source holds 3, so the result is 5 and 7.
        /// </summary>
        private List<Category> GetCategories(SqlConnection cn, int CallProviderID, List<Category> Source)
        {
            List<Category> wt = new();
            var cs = Categories.Instance(cn);

            // The readers below stay open while cs.Details runs on cn, so the queries use this
            // second connection instead of cn.
            using var NULLCn = TariscopeSettings.Connection.GetConnection();

            // Import categories from networks
            using (SqlCommand cm = MSSQL.NewQuery(NULLCn, String.Format(GET_CATEGORIES_FROM_NETWORKS_QUERY, CallProviderID)))
            using (SqlDataReader rs = cm.ExecuteReader())
            {
                while (rs.Read())
                {
                    if (rs.HasRows && Source.FirstOrDefault(x => x.Body.ID == Convert.ToInt32(rs[0])) == null)
                        wt.Add(new()
                        {
                            Body = cs.Details(Convert.ToInt32(rs[0])),
                            ID = Guid.NewGuid()
                        });
                }
            }

            // Import categories from codes
            using (SqlCommand cm = MSSQL.NewQuery(NULLCn, String.Format(GET_CATEGORIES_FROM_CODES_QUERY, CallProviderID)))
            using (SqlDataReader rs = cm.ExecuteReader())
            {
                while (rs.Read())
                {
                    if (rs.HasRows && Source.FirstOrDefault(x => x.Body.ID == Convert.ToInt32(rs[0])) == null &&
                        wt.FirstOrDefault(x => x.Body.ID == Convert.ToInt32(rs[0])) == null)
                        wt.Add(new()
                        {
                            Body = cs.Details(Convert.ToInt32(rs[0])),
                            ID = Guid.NewGuid()
                        });
                }
            }

            return wt;
        }

        /// <summary>
        /// Same pattern as GetCategories with a single query; the query already groups by PlaneID,
        /// so only Source needs to be checked.
        /// </summary>
        private List<Plan> GetPlans(SqlConnection pcn, int CallProviderID, List<Plan> Source)
        {
            List<Plan> wt = new();
            var pl = Planes.Instance(pcn);

            using var NULLCn = TariscopeSettings.Connection.GetConnection();

            using (SqlCommand cm = MSSQL.NewQuery(NULLCn, String.Format(GET_PLANS_QUERY, CallProviderID)))
            using (SqlDataReader rs = cm.ExecuteReader())
            {
                while (rs.Read())
                {
                    if (rs.HasRows && Source.FirstOrDefault(x => x.Body.ID == Convert.ToInt32(rs[0])) == null)
                        wt.Add(new()
                        {
                            Body = pl.Details(Convert.ToInt32(rs[0])),
                            ID = Guid.NewGuid()
                        });
                }
            }

            return wt;
        }

        /// <summary>
        /// Works like GetPlans, with currency IDs taken from the provider's tariff settings.
        /// </summary>
        private List<Currency> GetCurrencies(SqlConnection pcn, int CallProviderID, List<Currency> Source)
        {
            List<Currency> wt = new();
            var pl = CurrencyNames.Instance(pcn);

            using var NULLCn = TariscopeSettings.Connection.GetConnection();

            using (SqlCommand cm = MSSQL.NewQuery(NULLCn, String.Format(GET_CURRENCIES_QUERY, CallProviderID)))
            using (SqlDataReader rs = cm.ExecuteReader())
            {
                while (rs.Read())
                {
                    if (rs.HasRows && Source.FirstOrDefault(x => x.Body.ID == Convert.ToInt32(rs[0])) == null)
                        wt.Add(new()
                        {
                            Body = pl.Details(Convert.ToInt32(rs[0])),
                            ID = Guid.NewGuid()
                        });
                }
            }

            return wt;
        }

        /// <summary>
        /// Every network the provider has is exported. A network whose category or tariff is not in
        /// the given lists gets Guid.Empty as that link instead of being skipped.
        /// </summary>
        private List<IPNetwork> GetNetworks(SqlConnection cn, int CallProviderID, List<Category> Categories, List<Tarif> Tarifs)
        {
            List<IPNetwork> networks = new();

            foreach (var network in IPNetworks.Instance(cn).Load(CallProviderID))
            {
                Guid? categoryID = Categories.FirstOrDefault(x => x.Body.ID == network.CategoryID)?.ID;
                Guid? tarifLink = Tarifs.FirstOrDefault(x => x.Body.ID == network.TarifID)?.ID;

                networks.Add(new()
                {
                    Body = network,
                    CategoryLink = categoryID ?? default(Guid),
                    TarifLink = tarifLink ?? default(Guid)
                });
            }

            return networks;
        }

        /// <summary>
        /// Only tariffs with a ProviderID value are wrapped, and each one gets a new Guid that
        /// settings, networks and codes later link to.
        /// </summary>
        private List<Tarif> GetTarifs(SqlConnection cn, int CallProviderID)
        {
            var tarifs = new List<Tarif>();
            foreach (var tarif in Tarifs.Instance(cn).Load(CallProviderID))
            {
                if (tarif.ProviderID.HasValue)
                    tarifs.Add(new()
                    {
                        Body = tarif,
                        ID = Guid.NewGuid()
                    });
            }
            return tarifs;
        }

        /// <summary>
        /// A setting is exported only when its plan, currency and tariff all resolve to wrappers;
        /// otherwise it is dropped without error.
        /// </summary>
        private List<TarifSetting> GetSettings(SqlConnection cn, int CallProviderID, List<Tarif> Tarifs, List<Plan> Plans, List<Currency> Currencies)
        {
            var settings = new List<TarifSetting>();
            foreach (var setting in TarifSettings.Instance(cn).Load(CallProviderID))
            {
                var pl = Plans.FirstOrDefault(x => x.Body.ID == setting.PlaneID)?.ID;
                var cry = Currencies.FirstOrDefault(x => x.Body.ID == setting.CurrencyID)?.ID;
                var tr = Tarifs.FirstOrDefault(x => x.Body.ID == setting.TarifID);
                if(cry != null && pl != null && tr != null)
                {
                    var settID = Guid.NewGuid();
                    settings.Add(new()
                    {
                        Body = setting,
                        PlanLink = pl.Value,
                        ID = settID,
                        CurrencyLink = cry.Value
                    });
                    // This changes the tariff wrapper that is already in the caller's list, which
                    // is how a tariff learns its settings.
                    tr.SettingLinks.Add(settID);
                }
            }
            return settings;
        }

        /// <summary>
        /// Loads modifiers by each setting's database ID, gives each one a Guid, and records that
        /// Guid in the owning setting's ModifierLinks.
        /// </summary>
        private List<TarifModifier> GetModifiers(SqlConnection cn, List<TarifSetting> Settings)
        {
            var modifiers = new List<TarifModifier>();
            var comp = new TarifModifiers(cn);
            foreach (var setting in Settings)
            {
                foreach (var modifier in comp.Load(setting.Body.ID))
                {
                    var mId = Guid.NewGuid();
                    modifiers.Add(new()
                    {
                        Body = modifier,
                        ID = mId
                    });
                    setting.ModifierLinks.Add(mId);
                }
            }
            return modifiers;
        }

        /// <summary>
        /// Mirrors GetModifiers for stages, recording each stage Guid in the setting's StageLinks.
        /// </summary>
        private List<TarifStage> GetStages(SqlConnection cn, List<TarifSetting> Settings)
        {
            var stages = new List<TarifStage>();
            var comp = new TarifStages(cn);
            foreach (var setting in Settings)
            {
                foreach (var modifier in comp.Load(setting.Body.ID))
                {
                    var sID = Guid.NewGuid();
                    stages.Add(new()
                    {
                        Body = modifier,
                        ID = sID
                    });
                    setting.StageLinks.Add(sID);
                }
            }
            return stages;
        }

        /// <summary>
        /// Reads every tariff-code pair for the provider, then fills in each code's record and
        /// names in parallel threads. Only tariffs and categories are read from the shared lists,
        /// and results go into a concurrent queue.
        /// </summary>
        private List<Code> GetCodes(int CallProviderID, List<Tarif> Tarifs, List<Category> Categories)
        {
            List<TelephoneCodeTarif> rates;
            using (var NULLCn = TariscopeSettings.Connection.GetConnection())
            {
                rates = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(NULLCn).GetTarifsForCodes(CallProviderID);
            }

            // With no rates there is nothing to split, so no threads are started.
            if (rates.Count == 0) return new List<Code>();

            // Integer division, for example 20 rates with 8 tasks gives 2 each. Threads 0–7 take
            // rates 0–15, and thread 8 skips 16 and takes the remaining 4. With 5 rates partCount
            // is 0, so threads 0–7 get empty lists and thread 8 takes all 5.
            var partCount = rates.Count / TASKS_COUNT;

            List<Thread> threads = new();

            // Several threads enqueue at the same time, so a plain List would not be usable here.
            ConcurrentQueue<Code> codes = new();

            for (int i = 0; i <= TASKS_COUNT; i++)
            {
                Thread th = new Thread(new ParameterizedThreadStart((ratesPart) =>
                {
                    // Each thread opens its own connection instead of sharing one SqlConnection
                    // across threads.
                    using var cn = TariscopeSettings.Connection.GetConnection();

                    var codeComponent = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);
                    foreach (var tarifCode in ratesPart as List<TelephoneCodeTarif>)
                    {
                        var tarifLink = Tarifs.FirstOrDefault(x => x.Body.ID == tarifCode.TariffID)?.ID;
                        var category = Categories.FirstOrDefault(x => x.Body.ID == tarifCode.CategoryID);
                        // Codes whose tariff was not exported are left out; a missing category
                        // only yields Guid.Empty as the category link.
                        if (tarifLink != null)
                        {
                            var names = codeComponent.GetNamesForCode(tarifCode.ID);
                            var tc = codeComponent.GetCode(tarifCode.ID);
                            codes.Enqueue(new()
                            {
                                Body = tc,
                                CallType = tarifCode.CallType,
                                TarifLink = tarifLink.Value,
                                CategoryLink = category?.ID ?? default(Guid),
                                Names = names
                            });
                        }
                    }
                }));

                var takeCount = i == TASKS_COUNT ? rates.Count : partCount;
                // ToList turns the slice into its own list before the thread starts, so each
                // thread gets a fixed set of rates.
                th.Start(rates.Skip(partCount * i).Take(takeCount).ToList());

                threads.Add(th);
            }

            // Join blocks until every thread finishes, so the queue is complete before it is
            // copied. Its order follows completion, not the order of rates.
            foreach (var th in threads)
            {
                th.Join();
            }

            return codes.ToList();
        }
    }
}
