/*
 * Manages call rates and their dated settings in the database, per rate plane, and exposes the
 * filtered rate list as an export table. Editing one rate works on two in-memory pools that the
 * caller clears first. SettingsPool holds the rate's dated setting entries. ModifiersPool maps
 * each entry's ID to a processor holding its time modifiers and stages, one modifier being the
 * common entry that carries the base rate and minimum cost. LoadRate or the single-item edit
 * methods fill the pools, and EditRate or AddRate write them back. For the list view, LoadRates
 * fills Rates, UpdateSearchPool filters it into SearchPool, and the export members read SearchPool
 * together with the Currencies and RatePlanes lookups.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Extensions;
using Microsoft.AspNetCore.Http;
using QuataRo.Tariscope.WebAdministration.Export;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	/// <summary>
	/// Manager class for rates
	/// </summary>
	public class ProviderRatesManager : CookieBase<ProviderRateModel>, IExport, ITariscopeExportTable
	{
		/// <summary>
		/// Counts calls whose tariff setting belongs to the rate put in place of {0};
		/// IsTarifCharged uses a count above zero to keep charged rates from being deleted.
		/// </summary>
		private const string CALLS_COUNT_WITH_TARIFF = "SELECT COUNT(C.ID) From Calls AS C WHERE TarifSettingID IN (SELECT T.ID FROM TarifSettings AS T WHERE T.TarifID={0})";

		/// <summary>
		/// By default is incoming
		/// </summary>
		public static bool IsOutgoing = false;

		#region Properties

		/// <summary>
		/// Provider ID
		/// </summary>
		public int ProviderID { get; set; }
		/// <summary>
		/// Selected plane
		/// </summary>
		public int CurrentPlane { get; set; }
		/// <summary>
		/// Search string
		/// </summary>
		public string Search { get; set; }
		/// <summary>
		/// Current list of rates
		/// </summary>
		public List<ProviderRateModel> Rates { get; set; }
		/// <summary>
		/// Result of search by Search value
		/// </summary>
		public List<ProviderRateModel> SearchPool { get; set; }
		/// <summary>
		/// List of planes
		/// </summary>
		public Dictionary<int, string> RatePlanes { get; set; }
		/// <summary>
		/// List of providers
		/// </summary>
		public Dictionary<int, string> Providers { get; set; }
		/// <summary>
		/// List of currencies
		/// </summary>
		public Dictionary<int, string> Currencies { get; set; }
		/// <summary>
		/// Current list of settings
		/// </summary>
		public List<ProviderRateSettingsModel> SettingsPool { get; set; }
		/// <summary>
		/// Current list of modifiers
		/// </summary>
		public Dictionary<int, ProviderRatesModifiersProcessor> ModifiersPool { get; set; }

		#endregion

		public ProviderRatesManager()
			: base("ProviderRates")
		{
		}

		public override void InitColumns()
		{
			// Key order and count match the ten export columns; true marks the columns shown by
			// default (description, rate, date, provider and plane).
			Columns = new Dictionary<string, bool>()
			{
				{ "desc", true },
				{ "id", false },
				{ "rate", true },
				{ "currName", false },
				{ "date", true },
				{ "round", false },
				{ "digits", false },
				{ "provider", true },
				{ "plane", true },
				{ "text", false },
			};
		}

		public override List<ProviderRateModel> Sort(List<ProviderRateModel> list)
		{
			// The case labels are matched as they stand and each sorts by the field shown, so
			// "Code" orders by Settings.Rate and "Distance" by ProviderID. Every case returns a
			// new list, while an unknown name returns the input list itself, unsorted.
			switch (SortColumnName)
			{
				case "Description":
					return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
				case "ID":
					return IsAsc ? list.OrderBy(item => item.ID).ToList() : list.OrderByDescending(item => item.ID).ToList();
				case "Code":
					return IsAsc ? list.OrderBy(item => item.Settings.Rate).ToList() : list.OrderByDescending(item => item.Settings.Rate).ToList();
				case "CategoryID":
					return IsAsc ? list.OrderBy(item => item.Settings.CurrencyID).ToList() : list.OrderByDescending(item => item.Settings.CurrencyID).ToList();
				case "CallType":
					return IsAsc ? list.OrderBy(item => item.Settings.RecDate).ToList() : list.OrderByDescending(item => item.Settings.RecDate).ToList();
				case "Latitude":
					return IsAsc ? list.OrderBy(item => item.Settings.RoundTo).ToList() : list.OrderByDescending(item => item.Settings.RoundTo).ToList();
				case "Longitude":
					return IsAsc ? list.OrderBy(item => item.Settings.RoundCostTo).ToList() : list.OrderByDescending(item => item.Settings.RoundCostTo).ToList();
				case "Distance":
					return IsAsc ? list.OrderBy(item => item.ProviderID).ToList() : list.OrderByDescending(item => item.ProviderID).ToList();
				case "Rate":
					return IsAsc ? list.OrderBy(item => item.RatePlaneID).ToList() : list.OrderByDescending(item => item.RatePlaneID).ToList();
				case "FromDate":
					return IsAsc ? list.OrderBy(item => item.Settings.AccountDescription).ToList() : list.OrderByDescending(item => item.Settings.AccountDescription).ToList();
				default:
					return list;
			}
		}

		public bool MultiEditRate(ProviderRateMultiEditModel model)
		{
            // An ID of 0 in the list rejects the whole request before any database work. An empty
            // or unparsable string gives an empty list, so the method returns true without
            // changing anything.
            List<int> IDs = StringToList(model.IDs);
            if(IDs.Contains(0))
            {
                return false;
            }
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				TarifSettings TarifSettingsTable = TarifSettings.Instance(conn);
				foreach(var rateID in IDs) 
				{
					TarifSetting ts = TarifSettingsTable.Details(rateID);
					// Only the field groups whose flags are set in the model are overwritten; all
					// other columns of the stored setting keep their values.
					model.CopyToTarifSetting(ref ts);
					// A setting without a currency gets the main currency. GetMainCurrencyID opens
					// its own connection on every pass of this loop.
					if (ts.CurrencyID == 0)
						ts.CurrencyID = GetMainCurrencyID();
					TarifSettingsTable.Save(ts);
				}
			}
            return true;
		}

		public bool EditRate(ProviderRateModel rate)
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				TarifSettings TarifSettingsTable = TarifSettings.Instance(conn);
				TarifModifiers TarifModifierTable = new TarifModifiers(conn);
				TarifStages TarifStagesTable = new TarifStages(conn);

				Tarif tarif = TarifsTable.Details(rate.ID);
				tarif.Name = rate.Description;
				// The setting entries are written only when the rate's name was saved, and the
				// return value reflects only that first save.
				bool result = TarifsTable.Save(tarif);
				if (result)
				{
					foreach (ProviderRateSettingsModel s in SettingsPool)
					{
						if (s.IsForDelete)
						{
							TarifSettingsTable.Delete(s.ID);
							continue;
						}
						TarifSetting setting;
						int id;

						// Entries already in the database are loaded by their own ID. New entries
						// are inserted for CurrentPlane and this rate, and the inserted row's ID
						// is then used to link modifiers and stages.
						if (s.IsFromDB)
						{
							setting = TarifSettingsTable.Details(s.ID);
							id = s.ID;
						}
						else
						{
							id = TarifSettingsTable.Add(CurrentPlane, rate.ID, s.RecDate);
							setting = TarifSettingsTable.Details(id);
						}
						// The pool is looked up by the entry's pool ID (s.ID), not by the newly
						// inserted ID, so every entry kept for saving needs a processor in
						// ModifiersPool. The common modifier is taken out of the list so that its
						// rate and minimum cost go into the setting row itself and are not written
						// as a modifier row. Because it is removed here, one filled pool supports
						// one save.
						ProviderRateModifierModel m = ModifiersPool[s.ID].ModifiersPool.FirstOrDefault(x => x.IsCommon == true);
						ModifiersPool[s.ID].ModifiersPool.Remove(m);
						setting.Tarif = m.Rate;
						setting.MinimumCost = m.MinimumCost;
						// This runs after Tarif and MinimumCost are set, and the settings copy
						// leaves those two fields alone, so they keep the common modifier's
						// values.
						s.CopyToTarifSetting(ref setting);
						TarifSettingsTable.Save(setting);

						// Pool entries flagged for deletion but never saved are skipped.
						foreach (ProviderRateModifierModel x in ModifiersPool[s.ID].ModifiersPool)
						{
							// Rows from the database are deleted or updated. New entries are
							// inserted with the setting ID.
							if (x.ForDelete && x.IsFromDB)
								TarifModifierTable.Delete(x.ID);
							else if (!x.ForDelete && x.IsFromDB)
							{
								TarifModifier tm = TarifModifierTable.Details(x.ID);
								x.CopyToTarifModifier(ref tm, id);
								TarifModifierTable.Save(tm);
							}
							else if (!x.ForDelete)
							{
								TarifModifierTable.Add(x.ToTarifModifier(id));
							}
						}

						// Stages follow the same delete, update and insert rules as the modifiers
						// above.
						foreach (ProviderRateStageModel x in ModifiersPool[s.ID].StagesPool)
						{
							if (x.ForDelete && x.IsFromDB)
								TarifStagesTable.Delete(x.ID);
							else if (!x.ForDelete && x.IsFromDB)
							{
								TarifStage ts = TarifStagesTable.Details(x.ID);
								x.CopyToTarifStage(ref ts, id);
								TarifStagesTable.Save(ts);
                            }
							else if (!x.ForDelete)
							{
								TarifStagesTable.Add(x.ToTarifStage(id));
							}
						}

						// When the charging text names no existing service, a service with that
						// name is created, given a history entry dated at the setting's date (or
						// now), and saved as active with automatic period. A name that already
						// exists creates nothing.
						if (!string.IsNullOrWhiteSpace(setting.AccountsDescription))
						{
							DAL.Services Servicestable = DAL.Services.Instance(conn);
							int scount = Servicestable.Load(true).Where(svc => svc.Name == setting.AccountsDescription).Count();
							if (scount == 0)
							{
								int sid = Servicestable.Add(setting.AccountsDescription);
								var sObj = Servicestable.Details(sid);
								if (sObj != null)
								{
									var serviceHistory = ServiceHistory.Instance(conn);
									serviceHistory.Add(sid, 0, setting.RecDate ?? DateTime.Now);
									sObj.Active = true;
									sObj.Period = ServicePeriodEnum.Auto;
									Servicestable.Save(sObj);
								}
							}
						}
					}

				}
				return result;
			}
		}

		public ProviderRateModel LoadRate(int id)
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				TarifSettings TarifSettingsTable = TarifSettings.Instance(conn);
				TarifModifiers TarifModifierTable = new TarifModifiers(conn);
				TarifStages TarifStagesTable = new TarifStages(conn);

				Tarif tarif = TarifsTable.Details(id);
				// A rate without a provider gets provider 0. The model is tied to CurrentPlane,
				// not to a plane stored with the rate.
				ProviderRateModel model = new ProviderRateModel() { ID = tarif.ID, Description = tarif.Name, ProviderID = tarif.ProviderID ?? default(int), RatePlaneID = CurrentPlane };

				TarifSettingsTable.Load(CurrentPlane, model.ID);
				// SettingsPool and ModifiersPool must already exist and should be cleared first:
				// Dictionary.Add throws on a setting ID that is already present. Settings are
				// taken for CurrentPlane only and added oldest date first.
				foreach (TarifSetting setting in TarifSettingsTable.Load(CurrentPlane, model.ID).OrderBy(x => x.RecDate))
				{
					SettingsPool.Add(new ProviderRateSettingsModel()
					{
						ID = setting.ID,
						Rate = setting.Tarif,
						CurrencyID = setting.CurrencyID,
						RecDate = setting.RecDate ?? DateTime.Now,
						RoundTo = (int)setting.RoundTo,
						RoundDurationDown = setting.RoundDurationDown,
						MininmumDuration = setting.MinimumDuration,
						RoundCostTo = (int)setting.RoundCostTo,
						RoundCostDown = setting.RoundCostDown,
						FreeSeconds = (int)setting.FreeSeconds,
						SubstractSeconds = (int)setting.SubstractSeconds,
						ConnectionCostLessThen = setting.ConnectionCostBound,
						ThenConnFee = setting.ConnectionCostBefore,
						ElseConnFee = setting.ConnectionCostAfter,
						SingleCall = setting.IsSingleCallStages,
						EnableAccountingMode = setting.UseAccounts,
						EverySub = setting.AccountsDNs,
						AccountDescription = setting.AccountsDescription
					});

					ProviderRatesModifiersProcessor currentProcessor = new ProviderRatesModifiersProcessor();
					// Each processor is seeded with the common modifier built from the setting's
					// own Tarif and MinimumCost, under the fixed ID -9999. The save methods later
					// read this entry back into the setting row.
					currentProcessor.Add(new ProviderRateModifierModel() { ID = -9999, IsCommon = true, Rate = setting.Tarif, MinimumCost = setting.MinimumCost });
					ModifiersPool.Add(setting.ID, currentProcessor);

					TarifModifier[] modifiers = (new TarifModifiers(conn)).Load(setting.ID).ToArray();
					foreach (TarifModifier modifier in modifiers)
					{
						ModifiersPool[setting.ID].Add(new ProviderRateModifierModel()
							{
							ID = modifier.ID,
							DayType = modifier.DayType,
							Rate = modifier.Tarif,
							RateID = setting.ID,
							FromHour = modifier.TimeFrom,
							ToHour = modifier.TimeTo,
							MinimumCost = modifier.MinimumCost
						});
					}

					TarifStage[] stages = (new TarifStages(conn)).Load(setting.ID).ToArray();

					foreach (TarifStage stage in stages)
					{
						// Stages are added straight to StagesPool, unlike modifiers, which go
						// through the processor's Add method.
						ModifiersPool[setting.ID].StagesPool.Add(new ProviderRateStageModel()
						{
							ID = stage.ID,
							Quantity = (int)stage.MaxAmount,
							Factor = (decimal)stage.ScaleFactor,
						});
					}
				}

				return model;
			}
		}

		public int AddRate(ProviderRateModel rate)
		{
			int id = 0;
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				TarifSettings TarifSettingsTable = TarifSettings.Instance(conn);
				TarifModifiers TarifModifierTable = new TarifModifiers(conn);
				TarifStages TarifStagesTable = new TarifStages(conn);

				// The rate is created under the manager's ProviderID, not rate.ProviderID. Every
				// kept setting entry is then inserted as new for CurrentPlane.
				id = TarifsTable.Add(rate.Description, ProviderID);

				foreach (ProviderRateSettingsModel s in SettingsPool)
				{
					if (s.IsForDelete)
						continue;

					int settingsId = TarifSettingsTable.Add(CurrentPlane, id, s.RecDate);
					TarifSetting settings = TarifSettingsTable.Details(settingsId);
					// As in EditRate, the pool is keyed by the entry's pool ID, and the common
					// modifier is moved into the setting row. Remaining modifiers and stages are
					// all inserted unless flagged for deletion, whatever their IsFromDB value.
					ProviderRateModifierModel r = ModifiersPool[s.ID].ModifiersPool.FirstOrDefault(x => x.IsCommon == true);
					ModifiersPool[s.ID].ModifiersPool.Remove(r);
					settings.Tarif = r.Rate;
					settings.MinimumCost = r.MinimumCost;
					s.CopyToTarifSetting(ref settings);
					TarifSettingsTable.Save(settings);

					foreach (ProviderRateModifierModel x in ModifiersPool[s.ID].ModifiersPool)
					{
						if (!x.ForDelete)
							TarifModifierTable.Add(x.ToTarifModifier(settingsId));
					}

					foreach (ProviderRateStageModel x in ModifiersPool[s.ID].StagesPool)
					{
						if (!x.ForDelete)
							TarifStagesTable.Add(x.ToTarifStage(settingsId));
					}

					if (!string.IsNullOrWhiteSpace(settings.AccountsDescription))
					{
						DAL.Services Servicestable = DAL.Services.Instance(conn);
						int scount = Servicestable.Load(true).Where(svc => svc.Name == settings.AccountsDescription).Count();
						if (scount == 0)
						{
							int sid = Servicestable.Add(settings.AccountsDescription);
							var sObj = Servicestable.Details(sid);
							if (sObj != null)
							{
								var serviceHistory = ServiceHistory.Instance(conn);
								serviceHistory.Add(sid, 0, settings.RecDate ?? DateTime.Now);
								sObj.Active = true;
								sObj.Period = ServicePeriodEnum.Auto;
								Servicestable.Save(sObj);
							}
						}
					}
				}
			}
			return id;
		}

        /// <summary>
        /// Returns the default value when the pools are missing or the setting entry has no
        /// processor.
        /// </summary>
        public ProviderRateStageModel GetStage(int id, int recid)
        {
            if (ModifiersPool == null || !ModifiersPool.ContainsKey(recid))
            {
                return default(ProviderRateStageModel);
            }
            return ModifiersPool[recid].StagesPool.FirstOrDefault(x => x.ID == id);
        }

        public bool DeleteStage(int id, int recid)
        {
            if (ModifiersPool == null || !ModifiersPool.ContainsKey(recid))
            {
                return false;
            }

			// A match whose ID is 0 counts as not found. Deletion is only a flag: the entry is
			// removed and re-added, so it moves to the end of the pool, and EditRate decides what
			// to do with it later.
			var fromPool = ModifiersPool[recid].StagesPool.FirstOrDefault(x => x.ID == id);
			if(fromPool.ID == 0)
            {
				return false;
            }
			ModifiersPool[recid].StagesPool.Remove(fromPool);
			fromPool.ForDelete = true;
			ModifiersPool[recid].StagesPool.Add(fromPool);

			return true;
        }

        public bool EditStage(int StageId, int RecDateId, int Quantity, decimal Factor)
        {
			if(ModifiersPool == null || !ModifiersPool.ContainsKey(RecDateId)) {
				return false;
			}

			// StageId 0 means a new stage, and its ID comes from the processor's GetNewID2.
			// Otherwise the existing stage is taken out, updated and re-added; an unmatched ID
			// returns false.
			if (StageId == 0)
			{
				ModifiersPool[RecDateId].StagesPool.Add(new ProviderRateStageModel() { ID = ModifiersPool[RecDateId].GetNewID2, Quantity = Quantity, Factor = Factor});
				return true;
			}
			else
			{
				ProviderRateStageModel modifier = ModifiersPool[RecDateId].StagesPool.FirstOrDefault(x => x.ID == StageId);
				if (modifier.ID != 0)
				{
					ModifiersPool[RecDateId].StagesPool.Remove(modifier);
					modifier.Quantity = Quantity;
					modifier.Factor = Factor;
					ModifiersPool[RecDateId].StagesPool.Add(modifier);
					return true;
				}
			}
			return false;
		}

        public List<ProviderRateStageModel> GetStages(int id)
        {
            if (ModifiersPool == null || !ModifiersPool.ContainsKey(id))
            {
                return null;
            }
            // Stages flagged for deletion stay in the pool for the save step but are hidden from
            // callers.
            return ModifiersPool[id].StagesPool.Where(item => item.ForDelete == false).ToList();
        }

        public bool EditModifier(int ModifierId, int RecDateId, decimal RateMinute, decimal MinCost, int DayType, int FromHour, int ToHour)
		{
			if(ModifiersPool == null || !ModifiersPool.ContainsKey(RecDateId)) {
				return false;
			}

			// ModifierId 0 adds a new modifier with an ID from GetNewID. For the common modifier,
			// only rate and minimum cost can change; the day type and hours passed in are ignored.
			if (ModifierId == 0)
			{
				ModifiersPool[RecDateId].Add(new ProviderRateModifierModel() { ID = ModifiersPool[RecDateId].GetNewID, Rate = RateMinute, MinimumCost = MinCost, DayType = DayType, FromHour = FromHour, ToHour = ToHour });
				return true;
			}
			else
			{
				ProviderRateModifierModel modifier = ModifiersPool[RecDateId].ModifiersPool.FirstOrDefault(x => x.ID == ModifierId);
				if (modifier.ID != 0)
				{
					ModifiersPool[RecDateId].ModifiersPool.Remove(modifier);
					modifier.Rate = RateMinute;
					modifier.MinimumCost = MinCost;
					if (!modifier.IsCommon)
					{
						modifier.DayType = DayType;
						modifier.FromHour = FromHour;
						modifier.ToHour = ToHour;
					}
					ModifiersPool[RecDateId].Add(modifier);
					return true;
				}
			}
			return false;
		}

		public ProviderRateModifierModel GetModifier(int id, int recid)
		{
			if (ModifiersPool == null || !ModifiersPool.ContainsKey(recid))
			{
				return default(ProviderRateModifierModel);
			}
			return ModifiersPool[recid].Get().FirstOrDefault(x => x.ID == id);
		}

		public bool DeleteModifier(int id, int recid)
		{
			if (ModifiersPool == null || !ModifiersPool.ContainsKey(recid))
			{
				return false;
			}

			var fromPool = ModifiersPool[recid].Get().FirstOrDefault(x => x.ID == id);
			// The common modifier can never be deleted because it supplies the setting's base
			// rate. Other entries are only flagged and moved to the end of the pool.
			if(fromPool.ID == 0 || fromPool.IsCommon)
            {
				return false;
            }

			ModifiersPool[recid].ModifiersPool.Remove(fromPool);
			fromPool.ForDelete = true;
			ModifiersPool[recid].ModifiersPool.Add(fromPool);

			return true;
		}

        public ProviderRatesModifiersProcessor GetOrAddEmptyModifierProcessor(int id, int sec)
        {
            if (ModifiersPool == null)
            {
                return null;
            }

            // A missing setting entry gets a processor holding an empty common modifier, so later
            // edits and saves find one. A non-positive sec becomes 60: for example, sec 0 gives
            // 60, while sec 30 stays 30. CalculateRate then runs on every call.
            if (!ModifiersPool.ContainsKey(id))
			{
                var processor = new ProviderRatesModifiersProcessor();
                processor.Add(new ProviderRateModifierModel() { ID = processor.GetNewID, IsCommon = true });
                ModifiersPool.Add(id, processor);
			}
			ModifiersPool[id].CustomSeconds = sec <= 0 ? 60 : sec;
			ModifiersPool[id].CalculateRate();
            return ModifiersPool[id];
        }

        public void ClearModifiersPool()
		{
			if(ModifiersPool == null) {
				ModifiersPool = new Dictionary<int, ProviderRatesModifiersProcessor>();
			} else {
				ModifiersPool.Clear();
			}
		}

		/// <summary>
		/// Soft-deletes a setting entry by flagging it and putting it at the end of SettingsPool.
		/// EditRate then deletes it from the database, and AddRate skips it.
		/// </summary>
		public bool DeleteRate(int id)
		{
			if(SettingsPool == null) {
				return false;
			}

			var fromPool = SettingsPool.FirstOrDefault(x => x.ID == id);
			SettingsPool.Remove(fromPool);
			if(fromPool.ID == 0)
            {
				return false;
            }

			fromPool.IsForDelete = true;
			SettingsPool.Add(fromPool);

			return true;
		}

		public bool TakeRate(ProviderRateSettingsModel settings)
        {
			if (SettingsPool == null)
			{
				return false;
			}

			// An entry with the same ID is replaced, and any other entry is appended; for example,
			// settings with ID 5 replace the pooled entry with ID 5.
			var fromPool = SettingsPool.FirstOrDefault(x => x.ID == settings.ID);
			if(fromPool.ID != 0)
            {
				SettingsPool.Remove(fromPool);
			}

			SettingsPool.Add(settings);

			return true;
		}

		public void ClearSettingsPool()
		{
			if(SettingsPool == null) {
				SettingsPool = new List<ProviderRateSettingsModel>();
			} else {
				SettingsPool.Clear();
			}
		}

		/// <summary>
		/// Set Currencies property from database
		/// </summary>
		public void LoadCurrencies()
		{
			if(Currencies == null) {
				Currencies = new Dictionary<int, string>();
			} else {
				Currencies.Clear();
			}

			// Key 0 maps to empty text, so a setting with no currency (CurrencyID 0) still
			// resolves in GetCellText.
			Currencies.Add(0, string.Empty);

			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				CurrencyName[] currencies = CurrencyNames.Instance(conn).Load().ToArray();
				foreach (CurrencyName currency in currencies)
				{
					Currencies.Add(currency.ID, currency.Name + " - " + currency.Description);
				}
			}
		}

		/// <summary>
		/// Copy rates to another plane
		/// </summary>
		/// <param name="ids">Rates</param>
		/// <param name="toPlane">Target plane</param>
		/// <param name="fromPlane">Source plane</param>
		/// <returns>true - success</returns>
		public bool CopyTo(string ids, int toPlane, int fromPlane)
		{
			List<int> IDs = StringToList(ids);
			if (IDs.Count == 0)
			{
				return false;
			}

			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				// Per rate, the details view is copied onto the rate only when CopyToPlane reports
				// a count above 0. The method returns true even when nothing was copied, and false
				// only for an empty ID list.
				for(int n=0; n<IDs.Count; ++n)
				{
					if (TarifsTable.CopyToPlane(IDs[n], fromPlane, toPlane) > 0)
					{
						TarifsTable.DetailsView2(IDs[n], fromPlane).CopyTo(TarifsTable.Details(IDs[n]));
                    }
				}
			}
			return true;
		}

		/// <summary>
		/// Attach a provider with rates
		/// </summary>
		/// <param name="ids">Rates</param>
		/// <param name="providerid">Provider</param>
		/// <param name="incoming">Attach as incoming</param>
		/// <param name="outgoing">Attach as outgoing</param>
		/// <returns>true - success</returns>
		public bool SetupProvider(string ids, int providerid, bool incoming, bool outgoing)
		{
			List<int> IDs = StringToList(ids);
			if (IDs.Count == 0)
			{
				return false;
			}

			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				CallProvider provider = CallProviders.Instance(conn).Details(providerid);

				Tarifs TarifsTable = Tarifs.Instance(conn);
				foreach (int rateId in IDs)
				{
					// Provider 0 detaches every listed rate. When both directions are requested, a
					// copy of the rate with the same name goes to the provider's outgoing side and
					// the original to its incoming side, so each rate becomes two.
					if (providerid == 0)
					{
						TarifsTable.SetProvider(rateId, null);
					}
					else
					{
						if (incoming && outgoing)
						{
							TarifsTable.SetProvider(TarifsTable.AddCopy(rateId, TarifsTable.Details(rateId).Name), provider.OutgoingProviderID);
							TarifsTable.SetProvider(rateId, provider.IncomingProviderID);
						}
						else if (incoming)
						{
							TarifsTable.SetProvider(rateId, provider.IncomingProviderID);
						}
						else if (outgoing)
						{
							TarifsTable.SetProvider(rateId, provider.OutgoingProviderID);
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Set Providers property from database
		/// </summary>
		public void LoadProviders()
		{
			if(Providers == null) { 
				Providers = new Dictionary<int, string>();
			} else {
				Providers.Clear();
			}

			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				CallProvider[] providers = CallProviders.Instance(conn).Load().ToArray();
				foreach (CallProvider prov in providers)
				{
					// Providers with ID 1 or lower are left out of the list.
					if (prov.ID > 1)
						Providers.Add(prov.ID, prov.Name);
				}
			}
		}

		/// <summary>
		/// Multiply rates
		/// </summary>
		/// <param name="factor">Factor</param>
		/// <param name="plane">Rate plane</param>
		/// <param name="ids">Rates ids</param>
		public bool MultiplyRates(decimal factor, int plane, string ids)
		{
			List<int> IDs = StringToList(ids);
			if (IDs.Count == 0)
			{
				return false;
			}

			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				foreach (int rateId in IDs)
				{
					TarifsTable.MultiplyRates(rateId, plane, factor);
				}
			}
			return true;
		}

		public bool CleanRates(string ids)
		{
			List<int> IDs = StringToList(ids);
			if (IDs.Count == 0)
			{
				return false;
			}
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				TarifSettings TarifSettingsTable = TarifSettings.Instance(conn);
				foreach (var id in IDs){
					// Works from the Rates list loaded by LoadRates: IDs not in that list are
					// ignored. For a listed rate, only the one setting row shown for it is
					// deleted.
					var selRate = Rates.FirstOrDefault(x => x.ID == id);
					if (selRate != null)
						TarifSettingsTable.Delete(selRate.Settings.ID);
				}
			}
			return true;
		}

		/// <summary>
		/// Delete rates that are not charged
		/// </summary>
		/// <param name="ids">Rate ids. Comma separated</param>
		/// <returns>true - success</returns>
		public bool DeletePlane(string ids, out int i)
		{
			List<int> IDs = StringToList(ids);
			i = 0;
			if (IDs.Count == 0)
			{
				return false;
			}
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				foreach (int rateId in IDs)
				{
					// Rates that calls are charged against are kept and counted. For example, with
					// "3,4,5" where only 4 is charged, rates 3 and 5 are deleted, i is 1, and the
					// result is true.
					if (!IsTarifCharged(rateId))
					{
						TarifsTable.Delete(rateId);
					}
					else
					{
						i++;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Delete rate settings of a rate plane
		/// </summary>
		/// <param name="id">Rate plane ID</param>
		/// <param name="ids">Rate ids. Comma separated</param>
		/// <returns>true - success</returns>
		public bool DeleteRate(int id, string ids, out int i)
		{
			List<int> IDs = StringToList(ids);
			i = 0;
			if (IDs.Count == 0)
			{
				return false;
			}
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Tarifs TarifsTable = Tarifs.Instance(conn);
				foreach (int rateId in IDs)
				{
					// Same skip-and-count rule as DeletePlane, but only the settings of plane id
					// are removed and the rate itself stays.
					if (!IsTarifCharged(rateId))
					{
						TarifsTable.DeleteTarifSettingsByPlane(rateId, id);
					}
					else
					{
						i++;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Check the rates is charged
		/// </summary>
		/// <param name="TarifId">Rate ID</param>
		/// <returns>true - is charged</returns>
		public bool IsTarifCharged(int TarifId)
		{
			// Opens its own connection with a 30 second timeout, apart from any connection the
			// caller holds open.
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				using (SqlCommand command = MSSQL.NewQuery(connection, string.Format(CALLS_COUNT_WITH_TARIFF, TarifId), 30))
				{
					return Convert.ToInt32(command.ExecuteScalar()) > 0;
				}
			}
		}

		public static List<int> StringToList(string ids)
		{
			List<int> IDs = new List<int>();
			if (ids == null)
			{
				ids = "";
			}
			// Parts that int.TryParse rejects are dropped, and surrounding spaces are allowed. For
			// example, "1, 2,x,,3" gives [1, 2, 3], and null or "" gives an empty list.
			string[] records = ids.Split(',');
			foreach (string txt in records)
			{
				int recID;
				if (int.TryParse(txt, out recID))
				{
					IDs.Add(recID);
				}
			}

			return IDs;
		}



		/// <summary>
		/// Set RatePlans property from database
		/// </summary>
		public void LoadRatePlans()
		{
			if(RatePlanes == null) { 
				RatePlanes = new Dictionary<int, string>();
			} else {
				RatePlanes.Clear();
			}

			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				Plane[] planes = Planes.Instance(conn).Load().ToArray();

				foreach (Plane plane in planes)
				{
					RatePlanes.Add(plane.ID, plane.Name);
				}
			}
		}

		/// <summary>
		/// Load rates
		/// </summary>
		/// <param name="planeId">Rate plane ID</param>
		public void LoadRates(int planeId, bool loadAll = false)
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				var list = Tarifs.Instance(conn).DetailsView(ProviderID, planeId, loadAll);

				// Rates without a setting on the plane get zeros, false and a fixed early date in
				// place of the missing values. The settings filled here are the fields that
				// sorting, search and export read.
				Rates = list.Select(r => new ProviderRateModel { ID = r.ID, Description = r.Name, RatePlaneID = r.PlaneID ?? 0, ProviderID = r.ProviderID ?? 0, Settings = new ProviderRateSettingsModel
				{
					ID = r.TarifSettingID ?? 0,
					Rate = r.Tarif ?? 0,
					RecDate = r.RecDate ?? new DateTime(1900, 1, 1),
					CurrencyID = r.CurrencyID ?? 0,
					AccountDescription = r.AccountsDescription,
					RoundTo = r.RoundTo ?? 0,
					RoundCostTo = r.RoundCostTo ?? 0,
					FreeSeconds = r.FreeSeconds ?? 0,
					SubstractSeconds = r.SubstractSeconds ?? 0,
					RoundDurationDown = r.RoundDurationDown ?? false,
				}
				}).ToList();
			}
		}

		/// <summary>
		/// Get main currency ID
		/// </summary>
		/// <returns>Main currency ID</returns>
		public int GetMainCurrencyID()
		{
			using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
			{
				return CurrencyNames.Instance(conn).GetMainCurrency();
			}
		}

		public void UpdateSearchPool()
		{
			if (SearchPool == null)
			{
				SearchPool = new List<ProviderRateModel>();
			}
			else
			{
				SearchPool.Clear();
			}
			foreach (ProviderRateModel item in Rates)
			{
				bool desc = false;
				bool accounts = false;
				bool rate = false;
				bool round = false;
				// An empty search keeps every rate. Otherwise a rate is kept when the text
				// appears, ignoring case, in the description, the charging text, or the printed
				// rate or RoundTo. For example, "60" matches RoundTo 60 and also a rate printed as
				// 0.60.
				if (string.IsNullOrWhiteSpace(Search))
				{
					desc = true;
				}
				else
				{
					desc = item?.Description?.ToLower()?.Contains(Search.ToLower()) ?? false;
					accounts = item.Settings.AccountDescription?.ToLower()?.Contains(Search.ToLower()) ?? false;
					rate = item.Settings.Rate.ToString().ToLower().Contains(Search.ToLower());
					round = item.Settings.RoundTo.ToString().ToLower().Contains(Search.ToLower());
				}
				if (desc || rate || accounts || round)
				{
					SearchPool.Add(item);
				}
			}
		}

		public ExportTo Format { get; set; }

		/// <summary>
		/// The export reads SearchPool, so UpdateSearchPool must run before any rows are counted or
		/// read.
		/// </summary>
		public int ColumnsCount => 10;
		public int RowsCount => SearchPool.Count;

		public Type GetCellType(int row, int column)
		{
			switch (column)
			{
				case 0: return typeof(string);
				case 1: return typeof(int);
				case 2: return typeof(decimal);
				case 3: return typeof(int);
				case 4: return typeof(DateTime);
				case 5: return typeof(int);
				case 6: return typeof(int);
				case 7: return typeof(int);
				case 8: return typeof(int);
				case 9: return typeof(string);
				default: return typeof(string);
			}
		}

		public string GetColumnName(int column)
		{
			return ColumnHeaders[column];
		}

		public int GetColumnWidth(int column)
		{
			// Any export format other than the enum's default widens each column from 80 to 200.
			if (Format != default(ExportTo))
			{
				return 200;
			}
			return 80;
		}

		public int GetColumnHeadersHeight()
		{
			return 30;
		}

		public bool GetColumnVisible(int column)
		{
			// The column index is used directly on the base class's visibility list, which
			// InitColumns fills in the same order.
			return GetTableColumns()[column];
		}

		public bool GetRowVisible(int row)
		{
			return true;
		}

		public int GetRowHeight(int row)
		{
			return 20;
		}

		public string GetCellText(int row, int column)
		{
			switch (column)
			{
				case 0: return SearchPool[row].Description ?? string.Empty;
				case 1: return SearchPool[row].ID.ToString();
				case 2: return SearchPool[row].Settings.Rate.ToString();
				// Currency and plane are shown by name. LoadCurrencies and LoadRatePlans must have
				// loaded these keys, or the dictionary lookup throws.
				case 3: return Currencies[SearchPool[row].Settings.CurrencyID];
				case 4: return SearchPool[row].Settings.RecDate.ToString() ?? string.Empty;
				case 5: return SearchPool[row].Settings.RoundTo.ToString();
				case 6: return SearchPool[row].Settings.RoundCostTo.ToString();
				case 7: return SearchPool[row].ProviderID.ToString();
				case 8: return RatePlanes[SearchPool[row].RatePlaneID];
				case 9: return SearchPool[row].Settings.AccountDescription ?? string.Empty;
				default: return string.Empty;
			}
		}

		public ExportStyle GetTableStyle()
		{
			return Style.Value.GetRegularStyle();
		}

		public ExportStyle GetCellStyle(int row, int column)
		{
			// Row -1 gets the header style, and every other row the regular style.
			if (row != -1)
			{
				return Style.Value.GetRegularStyle();
			}
			return Style.Value.GetHeadStyle();
		}

		/// <summary>
		/// Header order matches the column indexes used by GetCellText and GetCellType.
		/// </summary>
		public string[] ColumnHeaders = new string[] { "Description", "ID", "Rate", "Currency name", "Rate date", "Rounding", "Digits after point", "Provider", "Rate plane", "Charger text"};
		public string[] DayTypeStr = new string[] { "Any other day", "Workday", "Saturday", "Sunday", "Holiday"};
		public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
	}
}
