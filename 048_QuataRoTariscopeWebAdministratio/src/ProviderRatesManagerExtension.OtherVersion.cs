/*
 * Copies the edit models of a rate onto database entities: time modifiers, stages and tariff
 * settings, either fully or, for multi-edit, only the field groups that are flagged. Modifier and
 * stage rows get a setting link only when they were not loaded from the database, so existing rows
 * keep their setting.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	/// <summary>
	/// Extensions for copying rate models to database entities
	/// </summary>
	public static partial class ProviderRatesManagerExtension
	{
		public static void CopyToTarifModifier(this ProviderRateModifierModel data, ref TarifModifier target, int settingId)
		{
			target.Tarif = data.Rate;
			target.MinimumCost = data.MinimumCost;
			// The common modifier is stored with day type and hours set to 0.
			if (!data.IsCommon)
			{
				target.DayType = data.DayType;
				target.TimeFrom = data.FromHour;
				target.TimeTo = data.ToHour;
			}
			else
			{
				target.DayType = 0;
				target.TimeFrom = 0;
				target.TimeTo = 0;
			}
			if (!data.IsFromDB) target.TarifSettingID = settingId;
		}

		public static TarifModifier ToTarifModifier(this ProviderRateModifierModel data, int settingId)
		{
			TarifModifier item = new TarifModifier();
			data.CopyToTarifModifier(ref item, settingId);
			return item;
		}

		public static void CopyToTarifStage(this ProviderRateStageModel data, ref TarifStage target, int settingId)
		{
			target.MaxAmount = data.Quantity;
			target.ScaleFactor = data.Factor;
			if (!data.IsFromDB) target.TarifSettingID = settingId;
		}

		public static TarifStage ToTarifStage(this ProviderRateStageModel data, int settingId)
		{
			TarifStage item = new TarifStage();
			data.CopyToTarifStage(ref item, settingId);
			return item;
		}

		/// <summary>
		/// Each flag gates one group of fields; for example, with only IsRounding set, only RoundTo
		/// and RoundDurationDown change. IsDurationDiv writes DurationDiv into FreeSeconds.
		/// </summary>
		public static void CopyToTarifSetting(this ProviderRateMultiEditModel data, ref TarifSetting target)
		{
				if (data.IsDurationDiv)
				{
					target.FreeSeconds = data.DurationDiv;
				}
				if (data.IsMinimumDuration)
				{
					target.MinimumDuration = data.MininmumDuration;
				}
                if (data.IsRenitialCost)
                {
                    target.ConnectionCostAfter = data.ElseConnFee;
                    target.ConnectionCostBefore = data.ThenConnFee;
                    target.ConnectionCostBound = data.ConnectionCostLessThen;
                }
                
                if (data.IsRounding)
				{
					target.RoundTo = data.RoundTo;
					target.RoundDurationDown = data.RoundDurationDown;
				}
				if (data.IsSubDur)
				{
					target.SubstractSeconds = data.SubstractSeconds;
				}
				if (data.IsRoundCost)
				{
					target.RoundCostTo = data.RoundCostTo;
					target.RoundCostDown = data.RoundCostDown;
				}

		}

        /// <summary>
        /// Tarif and MinimumCost are not copied here; the manager takes them from the common
        /// modifier.
        /// </summary>
        public static void CopyToTarifSetting(this ProviderRateSettingsModel data, ref TarifSetting target)
		{
			target.RecDate = data.RecDate;
			target.CurrencyID = data.CurrencyID;

			target.RoundTo = data.RoundTo;
			target.RoundDurationDown = data.RoundDurationDown;
			target.MinimumDuration = data.MininmumDuration;

			target.RoundCostTo = data.RoundCostTo;
			target.RoundCostDown = data.RoundCostDown;

			target.FreeSeconds = data.FreeSeconds;
			target.SubstractSeconds = data.SubstractSeconds;

			target.ConnectionCostBound = data.ConnectionCostLessThen;
			target.ConnectionCostBefore = data.ThenConnFee;
			target.ConnectionCostAfter = data.ElseConnFee;

			target.IsSingleCallStages = data.SingleCall;
			target.UseAccounts = data.EnableAccountingMode;
			target.AccountsDNs = data.EverySub;
			target.AccountsDescription = data.AccountDescription;
		}
	}
}
