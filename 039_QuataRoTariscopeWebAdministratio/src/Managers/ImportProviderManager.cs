/*
 * Copies a provider configuration model into the database as a new call provider, then imports its
 * currencies, categories, plans and the incoming and outgoing settings attached to that provider.
 * A single buffer maps each model GUID to the database ID it received, so every step resolves its
 * links through rows created or matched by earlier steps, and the call order inside Import follows
 * those dependencies. Most steps sit in their own try/catch, which logs a failure and moves on, so
 * a failed step leaves later lookups to throw and be logged in turn. Telephone codes are imported
 * on parallel threads, one per leading character.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using IPNetwork = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.IPNetwork;
using Tarif = QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers.Tarif;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public class ImportProviderManager : IDisposable
	{
        /// <summary>
        /// Maps model GUIDs to database IDs for every imported item; GUIDs must be unique across
        /// the whole model, including both provider sides, because Add throws on a repeated key.
        /// </summary>
        private Dictionary<Guid, int> IDsBuffer { get; set; }

		public ProviderConfigurationModel Model { get; private set; }

		/// <summary>
		/// Leaves Model null, so SetModel must be called before Import.
		/// </summary>
		public ImportProviderManager()
        {
			ResetIDsBuffer();
        }

		public ImportProviderManager(ProviderConfigurationModel Model)
        {
			this.Model = Model;

			ResetIDsBuffer();
        }

		public ImportProviderManager(string JSONModel)
        {
			Model = JsonConvert.DeserializeObject<ProviderConfigurationModel>(JSONModel);

			ResetIDsBuffer();
        }

		/// <summary>
		/// Seeds Guid.Empty with ID 1, so any link left as Guid.Empty resolves to database ID 1
		/// instead of throwing.
		/// </summary>
		public void ResetIDsBuffer()
        {
			IDsBuffer = new Dictionary<Guid, int>() { { Guid.Empty, 1 } };
        }

		/// <summary>
		/// Does not reset the buffer; call ResetIDsBuffer before importing again on the same
		/// instance, or the GUIDs already stored make Add throw.
		/// </summary>
		public void SetModel(ProviderConfigurationModel Model)
        {
			this.Model = Model;
        }

		public void SetModel(string JSONModel)
        {
			Model = JsonConvert.DeserializeObject<ProviderConfigurationModel>(JSONModel);
        }

        /// <summary>
        /// Returns the new provider's ID; exceptions from AddProvider or AddCallProvider are not
        /// caught here and propagate to the caller.
        /// </summary>
        public int Import(bool IsCopy = false)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
				string defaultName = Model.Name;

				// Only the original name is compared, so when "Main" exists every import yields
				// "Main" plus a space and the resource Copy text, even if that name already exists
				// too.
				if (IsCopy || CallProviders.Instance(cn).Load().Count(x => { return x.Name == Model.Name; }) > 0)
                {
					defaultName += " " + Strings.Resource.Copy;
                }

                // The provider row is created before anything else, so it remains even if every
                // later step fails.
                CallProvider Provider = AddProvider(cn, defaultName, Model.Description);

                try
                {
                    Logger.Status("Import currencies.");

                    // Currencies, categories and plans must be buffered before the provider
                    // settings below, which look up plan and currency IDs.
                    AddCurrenciesIfNotExist(cn, Model.Currencies);
                }
                catch (Exception e)
                {
                    Logger.Status("Import currencies error.");
                    Logger.Exception(e);
                }

                try
                {
                    Logger.Status("Import categories.");

                    AddCategoriesIfNotExist(cn, Model.Categories);
                }
                catch (Exception e)
                {
                    Logger.Status("Import categories error.");
                    Logger.Exception(e);
                }

                try
                {
                    Logger.Status("Import plans.");

                    AddPlansIfNotExist(cn, Model.Plans);
                }
                catch (Exception e)
                {
                    Logger.Status("Import plans error.");
                    Logger.Exception(e);
                }

                Logger.Status("Import incoming provider settings:");

                // Both calls share the same buffer, so tarif and setting GUIDs from the incoming
                // side remain present while the outgoing side is imported.
                AddCallProvider(cn, Provider.IncomingProviderID, Model.Incoming);

                Logger.Status("Import outgoing provider settings:");

                AddCallProvider(cn, Provider.OutgoingProviderID, Model.Outgoing);

                return Provider.ID;
            }
        }

        /// <summary>
        /// Matches existing currencies by Code only; a match reuses its ID and nothing else is
        /// updated, otherwise a new row is added with the model's name, description and code.
        /// </summary>
        private void AddCurrenciesIfNotExist(SqlConnection cn, List<Currency> Currencies)
        {
            CurrencyNames controler = CurrencyNames.Instance(cn);

            List<CurrencyName> DALcurrencies = controler.Load();

            foreach (Currency currency in Currencies)
            {
                CurrencyName found = DALcurrencies.FirstOrDefault(x => { return x.Code == currency.Body.Code; });

                IDsBuffer.Add(currency.ID, found == null ? controler.Add(currency.Body.Name, currency.Body.Description, currency.Body.Code) : found.ID);
            }
        }

        /// <summary>
        /// Matches by both Name and Description, so a category differing only in description
        /// becomes a new Custom category.
        /// </summary>
        private void AddCategoriesIfNotExist(SqlConnection cn, List<Models.Wrappers.Category> Categories)
        {
            QuataRo.Tariscope.DAL.Categories controler = QuataRo.Tariscope.DAL.Categories.Instance(cn);

            List<QuataRo.Tariscope.DAL.Category> DALcategories = controler.Load();

            foreach (Models.Wrappers.Category category in Categories)
            {
                QuataRo.Tariscope.DAL.Category found = DALcategories.FirstOrDefault(x => { return x.Name == category.Body.Name && x.Description == category.Body.Description; });

                IDsBuffer.Add(category.ID, found == null ? controler.Add(category.Body.Name, category.Body.Description, CategoryType.Custom) : found.ID);
            }
        }

        /// <summary>
        /// Matches on Name and Description like categories; a new plan needs Add, Details and Save
        /// because Add takes only the name.
        /// </summary>
        private void AddPlansIfNotExist(SqlConnection cn, List<Plan> Plans)
        {
            DAL.Planes controler = DAL.Planes.Instance(cn);

            List<DAL.Plane> DALplans = controler.Load();

            foreach (Plan plan in Plans)
            {
                DAL.Plane found = DALplans.FirstOrDefault(x => { return x.Name == plan.Body.Name && x.Description == plan.Body.Description; });

                if (found == null)
                {
                    int ID = controler.Add(plan.Body.Name);

                    DAL.Plane created = controler.Details(ID);

                    created.Description = plan.Body.Description;

                    controler.Save(created);

                    IDsBuffer.Add(plan.ID, ID);
                }
                else
                {
                    IDsBuffer.Add(plan.ID, found.ID);
                }
            }
        }

        /// <summary>
        /// Add takes only the name, so the row is reloaded, given its description and saved; the
        /// returned object carries the incoming and outgoing provider IDs used by Import.
        /// </summary>
        private CallProvider AddProvider(SqlConnection cn, string Name, string Description)
        {
            CallProviders controler = CallProviders.Instance(cn);

            int ID = controler.Add(Name);

            CallProvider Provider = controler.Details(ID);

            Provider.Description = Description;

            controler.Save(Provider);

            return Provider;
        }

        /// <summary>
        /// Order matters: tarifs must be buffered before settings, settings before modifiers and
        /// stages, and tarifs and categories before networks and codes, because each later step
        /// reads IDs written by earlier ones.
        /// </summary>
        private void AddCallProvider(SqlConnection cn, int CallProviderID, CallProviderConfigurationModel Provider)
        {
            try
            {
                Logger.Status("Import day modifiers.");

                AddDayModifiers(cn, CallProviderID, Provider.Days);
            }
            catch (Exception e)
            {
                Logger.Status("Import day modifiers error.");
                Logger.Exception(e);
            }

            try
            {
                Logger.Status("Import tarifs.");

                AddTarifs(cn, CallProviderID, Provider.Tarifs);
            }
            catch(Exception e)
            {
                Logger.Status("Import tarifs error.");
                Logger.Exception(e);
            }

            try
            {
                Logger.Status("Import tarif settings.");

                AddTarifSettings(cn, Provider.Tarifs, Provider.Settings);
            }
            catch (Exception e)
            {
                Logger.Status("Import tarif settings error.");
                Logger.Exception(e);
            }

            try
            {
                Logger.Status("Import tarif modifiers.");

                AddTarifModifiers(cn, Provider.Settings, Provider.Modifiers);
            }
            catch (Exception e)
            {
                Logger.Status("Import tarif modifiers error.");
                Logger.Exception(e);
            }

            try
            {
                Logger.Status("Import tarif stages.");

                AddTarifStages(cn, Provider.Settings, Provider.Stages);
            }
            catch (Exception e)
            {
                Logger.Status("Import tarif stages error.");
                Logger.Exception(e);
            }

            try
            {
                Logger.Status("Import ip networks.");

                AddIPNetworks(cn, CallProviderID, Provider.Networks);
            }
            catch (Exception e)
            {
                Logger.Status("Import ip networks error.");
                Logger.Exception(e);
            }

            try
            {
                Logger.Status("Import codes and rates.");

                AddCodesAndRates(CallProviderID, Provider.Codes);
            }
            catch (Exception e)
            {
                Logger.Status("Import codes and rates.");
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Day modifiers are always added, never matched, and are not recorded in the buffer since
        /// nothing links to them.
        /// </summary>
        private void AddDayModifiers(SqlConnection cn, int CallProviderID, List<Day> Days)
        {
            DateModifiers controler = new DateModifiers(cn);

            foreach (Day day in Days)
            {
                controler.Add(day.Body.DayDate, day.Body.EveryYear, day.Body.DayType, day.Body.Description, CallProviderID);
            }
        }

        /// <summary>
        /// Tarifs are always created for this provider, with no matching against existing rows.
        /// </summary>
        private void AddTarifs(SqlConnection cn, int CallProviderID, List<Tarif> Tarifs)
        {
            QuataRo.Tariscope.DAL.Tarifs controler = QuataRo.Tariscope.DAL.Tarifs.Instance(cn);

            foreach (Tarif tarif in Tarifs)
            {
                IDsBuffer.Add(tarif.ID, controler.Add(tarif.Body.Name, CallProviderID));
            }
        }

        /// <summary>
        /// Settings are reached only through a tarif's SettingLinks, so a setting no tarif links to
        /// is skipped and a link naming no setting is ignored.
        /// </summary>
        private void AddTarifSettings(SqlConnection cn, List<Tarif> Tarifs, List<Models.Wrappers.TarifSetting> Settings)
        {
            QuataRo.Tariscope.DAL.TarifSettings controler = QuataRo.Tariscope.DAL.TarifSettings.Instance(cn);

            foreach (Tarif tarif in Tarifs)
            {
                foreach (Guid setting in tarif.SettingLinks)
                {
                    Models.Wrappers.TarifSetting model = Settings.FirstOrDefault(x => { return x.ID == setting; });

                    if (model != null)
                    {
                        // RecDate.Value throws when RecDate is null, which ends this step for all
                        // remaining settings; plan, tarif and currency links must already be
                        // buffered.
                        int DALsettingID = controler.Add(IDsBuffer[model.PlanLink], IDsBuffer[tarif.ID], model.Body.RecDate.Value);

                        // Add stores only plan, tarif and date, so the row is reloaded and every
                        // other field copied before Save.
                        QuataRo.Tariscope.DAL.TarifSetting DALsetting = controler.Details(DALsettingID);

                        DALsetting.CurrencyID = IDsBuffer[model.CurrencyLink];

                        DALsetting.Tarif = model.Body.Tarif;
                        DALsetting.RoundTo = model.Body.RoundTo;
                        DALsetting.FreeSeconds = model.Body.FreeSeconds;
                        DALsetting.SubstractSeconds = model.Body.SubstractSeconds;
                        DALsetting.RoundCostTo = model.Body.RoundCostTo;

                        DALsetting.ConnectionCostBefore = model.Body.ConnectionCostBefore;
                        DALsetting.ConnectionCostAfter = model.Body.ConnectionCostAfter;
                        DALsetting.ConnectionCostBound = model.Body.ConnectionCostBound;

                        DALsetting.RoundDurationDown = model.Body.RoundDurationDown;
                        DALsetting.RoundCostDown = model.Body.RoundCostDown;
                        DALsetting.NoAccounts = model.Body.NoAccounts;
                        DALsetting.AccountsDescription = model.Body.AccountsDescription;
                        DALsetting.AccountsDNs = model.Body.AccountsDNs;
                        DALsetting.MinimumDuration = model.Body.MinimumDuration;
                        DALsetting.MinimumCost = model.Body.MinimumCost;
                        DALsetting.Stages = model.Body.Stages;
                        DALsetting.UseAccounts = model.Body.UseAccounts;
                        DALsetting.IsSingleCallStages = model.Body.IsSingleCallStages;
                        DALsetting.ConnectionCostBeforeAbs = model.Body.ConnectionCostBeforeAbs;
                        DALsetting.ConnectionCostAfterAbs = model.Body.ConnectionCostAfterAbs;
                        DALsetting.ConnectionCostBoundAbs = model.Body.ConnectionCostBoundAbs;
                        DALsetting.ConnectionCostBeforeIdx = model.Body.ConnectionCostBeforeIdx;
                        DALsetting.ConnectionCostAfterIdx = model.Body.ConnectionCostAfterIdx;
                        DALsetting.ConnectionCostBoundIdx = model.Body.ConnectionCostBoundIdx;

                        controler.Save(DALsetting);

                        // Buffered after the row is saved, so a setting linked from two tarifs
                        // gets a second database row and then throws here on the repeated GUID.
                        IDsBuffer.Add(model.ID, DALsettingID);
                    }
                }
            }
        }

        /// <summary>
        /// Iterates every setting in the model, not only those imported, so a setting without a
        /// buffer entry throws KeyNotFoundException and ends the modifier step.
        /// </summary>
        private void AddTarifModifiers(SqlConnection cn, List<Models.Wrappers.TarifSetting> Settings, List<Models.Wrappers.TarifModifier> Modifiers)
        {
            DAL.TarifModifiers controler = new DAL.TarifModifiers(cn);

            foreach (Models.Wrappers.TarifSetting setting in Settings)
            {
                foreach (Guid modifier in setting.ModifierLinks)
                {
                    Models.Wrappers.TarifModifier model = Modifiers.FirstOrDefault(x => { return x.ID == modifier; });

                    if (model != null)
                    {
                        // TarifID takes the buffered setting ID, not the tarif's ID.
                        DAL.TarifModifier DALmodifier = new DAL.TarifModifier()
                        {
                            TarifID = IDsBuffer[setting.ID],
                            DayType = model.Body.DayType,
                            TimeFrom = model.Body.TimeFrom,
                            TimeTo = model.Body.TimeTo,
                            Tarif = model.Body.Tarif,
                            MinimumCost = model.Body.MinimumCost
                        };

                        IDsBuffer.Add(model.ID, controler.Add(DALmodifier));
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same rules as AddTarifModifiers: stages are attached to the setting's
        /// buffered ID, and unknown stage links are skipped.
        /// </summary>
        private void AddTarifStages(SqlConnection cn, List<Models.Wrappers.TarifSetting> Settings, List<Models.Wrappers.TarifStage> Stages)
        {
            TarifStages controler = new TarifStages(cn);

            foreach (Models.Wrappers.TarifSetting setting in Settings)
            {
                foreach (Guid item in setting.StageLinks)
                {
                    Models.Wrappers.TarifStage model = Stages.FirstOrDefault(x => { return x.ID == item; });

                    if (model != null)
                    {
                        QuataRo.Tariscope.DAL.TarifStage DALitem = new QuataRo.Tariscope.DAL.TarifStage()
                        {
                            TarifID = IDsBuffer[setting.ID],
                            MaxAmount = model.Body.MaxAmount,
                            ScaleFactor = model.Body.ScaleFactor
                        };

                        IDsBuffer.Add(model.ID, controler.Add(DALitem));
                    }
                }
            }
        }

        /// <summary>
        /// Both the category and the tarif link must be buffered or Guid.Empty; otherwise the
        /// lookup throws and the remaining networks are not added.
        /// </summary>
        private void AddIPNetworks(SqlConnection cn, int CallProviderID, List<IPNetwork> Networks)
        {
            QuataRo.Tariscope.DAL.IPNetworks controler = QuataRo.Tariscope.DAL.IPNetworks.Instance(cn);

            foreach (IPNetwork net in Networks)
            {
                controler.Add(CallProviderID, net.Body.Network, net.Body.Mask, net.Body.Description, IDsBuffer[net.CategoryLink], IDsBuffer[net.TarifLink]);
            }
        }

        /// <summary>
        /// Sorts the caller's list in place, so the model's Codes order changes; the final order is
        /// that of the second sort, for example 7, 74, 8.
        /// </summary>
        private void AddCodesAndRates(int CallProviderID, List<Code> Codes)
        {
            Codes.Sort((Code x, Code y) => { return x.Body.Code.Length.CompareTo(y.Body.Code.Length); });
            Codes.Sort((Code x, Code y) => { return x.Body.Code.CompareTo(y.Body.Code); });

            // Groups codes by first character; for codes 7, 74 and 8 this gives groups '7' (7, 74)
            // and '8', hence two threads. An empty code string makes Code[0] throw here, outside
            // any thread.
            IEnumerable<IGrouping<char, Code>> threads = Codes.GroupBy(item => { return item.Body.Code[0]; }).Select(g => { return g; });

            List<Thread> imports = new List<Thread>();

            Logger.Status(string.Format("{0} threads will start to import the codes.", threads.Count()));

            foreach (IGrouping<char, Code> leadsInDigit in threads)
            {
                // Each thread opens its own connection and only reads the buffer, which no thread
                // writes to.
                Thread thread = new Thread(new ParameterizedThreadStart((obj) =>
                {
                    try
                    {
                    using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
                    {
                        QuataRo.Tariscope.DAL.TelephoneCodes controler = QuataRo.Tariscope.DAL.TelephoneCodes.Instance(cn);

                        foreach (Code model in obj as List<Code>)
                        {
                            // An existing code is reused by its code string; only a missing one is
                            // created, with its names.
                            TelephoneCodeInfo found = controler.GetCode(model.Body.Code);

                            if (found == null)
                            {
                                found = AddCode(controler, model.Body, model.Names);
                            }

                            // A missing tariff or category GUID throws KeyNotFoundException inside
                            // the thread, which ends this group's import and is logged by the
                            // thread itself.
                            controler.SaveTarif(found.ID, CallProviderID, IDsBuffer[model.TarifLink], IDsBuffer[model.CategoryLink], model.CallType, false);
                        }
                    }
                    }
                    catch (Exception e)
                    {
                        Logger.Status("Import codes and rates error.");
                        Logger.Exception(e);
                    }
                }));

                // ToList gives the thread its own list, matching the cast to List<Code> in the
                // thread body; a different type would make the cast null and the foreach throw.
                thread.Start(leadsInDigit.ToList());

                imports.Add(thread);
            }

            // Waits for every thread, so Import returns only after all groups finish or fail.
            imports.ForEach(thread => { thread.Join(); });
        }

        /// <summary>
        /// FindParent is given the code string before insertion, the names are stored per language
        /// key, and the row is reloaded by ID to return the created code.
        /// </summary>
        private TelephoneCodeInfo AddCode(QuataRo.Tariscope.DAL.TelephoneCodes controler, TelephoneCodeInfo Code, Dictionary<string, string> Names)
        {
            int ID = controler.AddCode(controler.FindParent(Code.Code), Code.Name, Code.Code, Code.FromDate, Code.ToDate);

            foreach (KeyValuePair<string, string> item in Names)
            {
                controler.AddLanguageString(ID, item.Key, item.Value);
            }

            return controler.GetCode(ID);
        }

        /// <summary>
        /// After Dispose the buffer and model are null, so Import or ResetIDsBuffer-free reuse
        /// throws NullReferenceException.
        /// </summary>
        public void Dispose()
        {
            IDsBuffer.Clear();
            IDsBuffer = null;

            Model = null;
        }
    }

	/// <summary>
	/// Carries the outcome of a telephone codes import: the three counts are fixed by the
	/// constructor, while IsSuccess and Message can still be changed afterwards.
	/// </summary>
	public class TelephoneCodesImportCompleteEventArgs : EventArgs
    {
		public bool IsSuccess { get; set; }

		public string Message { get; set; }

		public int NewCodes { get; private set; }
		public int NewCategories { get; private set; }
		public int NewRates { get; private set; }

		/// <summary>
		/// Message defaults to an empty string when omitted.
		/// </summary>
		public TelephoneCodesImportCompleteEventArgs(bool IsSuccess, int NewCodes, int NewCategories, int NewRates, string Message = "")
        {
			this.NewCodes = NewCodes;
			this.NewCategories = NewCategories;
			this.NewRates = NewRates;

			this.IsSuccess = IsSuccess;

			this.Message = Message;
        }
    }
}
