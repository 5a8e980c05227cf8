/*
 * Writes provider rate settings, time-of-day modifiers and volume stages from the web models onto
 * the data layer's tariff records. Single edits copy every field. The multi-edit copy changes only
 * what the form supplied, so one form can update many tariffs and leave the rest of each record
 * intact. Modifiers and stages each have a To method for a new record and a CopyTo method that
 * also carries the model's ID for an existing one.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class ProviderRatesManagerExtension
    {
        /// <summary>
        /// Numeric fields are narrowed with casts to the record's types. UseAccounts and NoAccounts
        /// are always written as opposites from one flag.
        /// </summary>
        public static void CopyToTarifSetting(this ProviderRateSettingsModel item, ref TarifSetting setting)
        {
            setting.CurrencyID = item.CurrencyID;
            setting.RoundTo = (short)item.RoundTo;
            setting.RoundDurationDown = item.RoundDurationDown;
            setting.MinimumDuration = item.MininmumDuration;
            setting.RoundCostTo = (byte)item.RoundCostTo;
            setting.RoundCostDown = item.RoundCostDown;
            setting.FreeSeconds = (long)item.FreeSeconds;
            setting.SubstractSeconds = (long)item.SubstractSeconds;
            setting.ConnectionCostBound = item.ConnectionCostLessThen;
            setting.ConnectionCostBefore = item.ThenConnFee;
            setting.ConnectionCostAfter = item.ElseConnFee;
            setting.IsSingleCallStages = item.SingleCall;
            setting.UseAccounts = item.EnableAccountingMode;
            setting.NoAccounts = !item.EnableAccountingMode;
            setting.AccountsDNs = item.EverySub;
            setting.AccountsDescription = item.AccountDescription;
        }

        /// <summary>
        /// No ID is set, so the record is a new one, and settingId links it to its tariff.
        /// </summary>
        public static TarifModifier ToTarifModifier(this ProviderRateModifierModel mod, int settingId)
        {
            return new TarifModifier
            {
                DayType = mod.DayType,
                Tarif = mod.Rate,
                TarifID = settingId,
                TimeFrom = mod.FromHour,
                TimeTo = mod.ToHour,
                MinimumCost = mod.MinimumCost
            };
        }

        /// <summary>
        /// Unlike ToTarifModifier, this copies the model's ID onto the record, so it matches an
        /// existing modifier.
        /// </summary>
        public static void CopyToTarifModifier(this ProviderRateModifierModel mod, ref TarifModifier item, int settingId)
        {
            item.ID = mod.ID;
            item.DayType = mod.DayType;
            item.Tarif = mod.Rate;
            item.TarifID = settingId;
            item.TimeFrom = mod.FromHour;
            item.TimeTo = mod.ToHour;
            item.MinimumCost = mod.MinimumCost;
        }

        /// <summary>
        /// Quantity becomes the stage's maximum amount and Factor its scale factor, both by cast.
        /// The ID is left unset for a new record.
        /// </summary>
        public static TarifStage ToTarifStage(this ProviderRateStageModel st, int settingId)
        {
            return new TarifStage
            {
                TarifID = settingId,
                MaxAmount = (long)st.Quantity,
                ScaleFactor = (double)st.Factor
            };
        }

        /// <summary>
        /// Uses the same mapping as ToTarifStage plus the model's ID, for updating an existing
        /// stage.
        /// </summary>
        public static void CopyToTarifStage(this ProviderRateStageModel st, ref TarifStage item, int settingId)
        {
            item.ID = st.ID;
            item.TarifID = settingId;
            item.MaxAmount = (long)st.Quantity;
            item.ScaleFactor = (double)st.Factor;
        }

        /// <summary>
        /// A null field, or a blank account description, leaves the record's value as it is, so a
        /// form carrying only a Rate of 0.5 changes Tarif alone. Plain bool fields cannot be null,
        /// so each is applied only when its CB_ number is 1.
        /// </summary>
        public static void CopyToTarifSetting(this ProviderRateMultiEditModel multi, ref TarifSetting item)
        {
            if (multi.CurrencyID.HasValue)
            {
                item.CurrencyID = multi.CurrencyID.Value;
            }

            if (multi.Rate.HasValue)
            {
                item.Tarif = multi.Rate.Value;
            }

            if (multi.RoundTo.HasValue)
            {
                item.RoundTo = (short)multi.RoundTo.Value;
            }

            if (multi.MininmumDuration.HasValue)
            {
                item.MinimumDuration = multi.MininmumDuration.Value;
            }

            if (multi.RoundCostTo.HasValue)
            {
                item.RoundCostTo = (byte)multi.RoundCostTo.Value;
            }

            if (multi.FreeSeconds.HasValue)
            {
                item.FreeSeconds = (long)multi.FreeSeconds.Value;
            }

            if (multi.SubstractSeconds.HasValue)
            {
                item.SubstractSeconds = (long)multi.SubstractSeconds.Value;
            }

            if (multi.ConnectionCostLessThen.HasValue)
            {
                item.ConnectionCostBound = multi.ConnectionCostLessThen.Value;
            }

            if (multi.ThenConnFee.HasValue)
            {
                item.ConnectionCostBefore = multi.ThenConnFee.Value;
            }

            if (multi.ElseConnFee.HasValue)
            {
                item.ConnectionCostAfter = multi.ElseConnFee.Value;
            }

            if (!string.IsNullOrWhiteSpace(multi.AccountDescription))
            {
                item.AccountsDescription = multi.AccountDescription;
            }

            if (multi.CB_1 == 1)
            {
                item.RoundDurationDown = multi.RoundDurationDown;
            }

            if (multi.CB_2 == 1)
            {
                item.RoundCostDown = multi.RoundCostDown;
            }

            // Both account flags change together so they stay opposite.
            if (multi.CB_3 == 1)
            {
                item.UseAccounts = multi.EnableAccountingMode;
                item.NoAccounts = !multi.EnableAccountingMode;
            }

            if (multi.CB_4 == 1)
            {
                item.AccountsDNs = multi.EverySub;
            }
        }
    }
}
