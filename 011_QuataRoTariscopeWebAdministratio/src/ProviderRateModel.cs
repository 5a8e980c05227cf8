/*
 * Defines provider rate data: a rate with its settings, per-period modifiers and stages, a form
 * for editing many rates at once, and a processor that derives modifier values from a common one.
 * The structs count a row as stored when its ID is positive and mark removal with a flag rather
 * than taking the item out of the list. ProviderRatesModifiersProcessor tracks which modifier is
 * common each time one is added. Its CalculateRate rebuilds the pool with each rate scaled to
 * CustomSeconds and a factor relative to the common rate. ServiceRateSettingsModel groups the
 * settings of a plan with one processor per integer key.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Model fro rates
    /// </summary>
    public class ProviderRateModel
    {
        /// <summary>
        /// Current ID
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Rate description
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Current provider ID
        /// </summary>
        public int ProviderID { get; set; }

        /// <summary>
        /// Current Rate plane id
        /// </summary>
        public int RatePlaneID { get; set; }

        /// <summary>
        /// Specifies rate is used for copy operation
        /// </summary>
        public bool IsForCopy { get; set; }

        /// <summary>
        /// Current settings
        /// </summary>
        public ProviderRateSettingsModel Settings { get; set; }
    }

    /// <summary>
    /// Settings model
    /// </summary>
    public struct ProviderRateSettingsModel
    {
        /// <summary>
        /// IsFromDB tests ID &gt; 0, so a zero or negative ID counts as not loaded from the
        /// database.
        /// </summary>
        public int ID { get; set; }
        public decimal Rate { get; set; }
        public DateTime RecDate { get; set; }
        public int CurrencyID { get; set; }
        public bool RoundDurationDown { get; set; }
        public int RoundTo { get; set; }
        public int MininmumDuration { get; set; }
        public int RoundCostTo { get; set; }
        public bool RoundCostDown { get; set; }
        public int FreeSeconds { get; set; }
        public int SubstractSeconds { get; set; }
        public decimal ConnectionCostLessThen { get; set; }
        public decimal ThenConnFee { get; set; }
        public decimal ElseConnFee { get; set; }
        public bool EnableAccountingMode { get; set; }
        public bool EverySub { get; set; }
        public string AccountDescription { get; set; }
        public bool SingleCall { get; set; }

        /// <summary>
        /// Specifies item is from database
        /// </summary>
        public bool IsFromDB => ID > 0;

        /// <summary>
        /// Specifies item is for delete
        /// </summary>
        public bool IsForDelete { get; set; }
    }

    /// <summary>
    /// Rates modifiers model
    /// </summary>
    public struct ProviderRateModifierModel
    {
        /// <summary>
        /// RateID links the modifier to a rate. The processor uses the first modifier with IsCommon
        /// set as the base for every Factor.
        /// </summary>
        public int ID { get; set; }
        public int RateID { get; set; }
        public int DayType { get; set; }
        public int FromHour { get; set; }
        public int ToHour { get; set; }
        /// <summary>
        /// Rate is the entered value; CalculateRate overwrites Rate2 and Factor.
        /// </summary>
        public decimal Rate { get; set; }
        public decimal Rate2 { get; set; }
        public decimal Factor { get; set; }
        public decimal MinimumCost { get; set; }
        public bool IsCommon { get; set; }

        /// <summary>
        /// Specifies object is from database
        /// </summary>
        public bool IsFromDB => ID > 0;

        /// <summary>
        /// Specifies is item for delete
        /// </summary>
        public bool ForDelete { get; set; }
    }

    /// <summary>
    /// Model for rate stages
    /// </summary>
    public struct ProviderRateStageModel
    {
        public int ID { get; set; }
        /// <summary>
        /// Stages follow the same positive-ID and ForDelete conventions as modifiers, and GetNewID2
        /// gives their new IDs.
        /// </summary>
        public int Quantity { get; set; }
        public decimal Factor { get; set; }

        /// <summary>
        /// Specifies object is from database
        /// </summary>
        public bool IsFromDB => ID > 0;

        /// <summary>
        /// Specifies is item for delete
        /// </summary>
        public bool ForDelete { get; set; }
    }

    /// <summary>
    /// Model for multi edit rate
    /// </summary>
    public class ProviderRateMultiEditModel
    {
        /// <summary>
        /// IDs holds the selected rates as a single string. The nullable fields can be left unset,
        /// while the boolean fields start as true.
        /// </summary>
        public string IDs { get; set; }
        public decimal? Rate { get; set; }
        public DateTime? RecDate { get; set; }
        public int? CurrencyID { get; set; }
        public bool RoundDurationDown { get; set; } = true;
        public int? RoundTo { get; set; }
        public int? MininmumDuration { get; set; }
        public int? RoundCostTo { get; set; }
        public bool RoundCostDown { get; set; } = true;
        public int? FreeSeconds { get; set; }
        public int? SubstractSeconds { get; set; }
        public decimal? ConnectionCostLessThen { get; set; }
        public decimal? ThenConnFee { get; set; }
        public decimal? ElseConnFee { get; set; }
        public bool EnableAccountingMode { get; set; } = true;
        public string AccountDescription { get; set; }
        public bool EverySub { get; set; } = true;
        public byte CB_1 { get; set; }
        public byte CB_2 { get; set; }
        public byte CB_3 { get; set; }
        public byte CB_4 { get; set; }
    }

    /// <summary>
    /// Provider rate modifiers processor
    /// </summary>
    public class ProviderRatesModifiersProcessor
    {
        /// <summary>
        /// Position of the common modifier in ModifiersPool, refreshed by Add. It is 0 before the
        /// first Add and -1 when no added modifier is common; in either case CommonRate and
        /// CommonID throw.
        /// </summary>
        private int commonIndex;
        public List<ProviderRateModifierModel> ModifiersPool { get; private set; }
        public List<ProviderRateStageModel> StagesPool { get; set; }
        /// <summary>
        /// Both read through commonIndex. CalculateRate keeps the item order, so the index still
        /// points at the same modifier afterwards.
        /// </summary>
        public decimal CommonRate { get { return ModifiersPool[commonIndex].Rate; } }
        public int CommonID { get { return ModifiersPool[commonIndex].ID; } }
        /// <summary>
        /// Rate2 = Rate * CustomSeconds / 60, so the default of 60 makes Rate2 equal to Rate.
        /// </summary>
        public int CustomSeconds { get; set; } = 60;
        /// <summary>
        /// Gives placeholder IDs for new items: with 3 modifiers GetNewID is -997, which IsFromDB
        /// treats as not stored. The values stay negative only while the pool holds fewer than 1000
        /// items.
        /// </summary>
        public int GetNewID => ModifiersPool.Count - 1000;
        public int GetNewID2 => StagesPool.Count - 1000;

        public ProviderRatesModifiersProcessor()
        {
            ModifiersPool = new List<ProviderRateModifierModel>();
            StagesPool = new List<ProviderRateStageModel>();
        }

        /// <summary>
        /// Returns a new list without soft-deleted modifiers. Changes to its items do not reach the
        /// pool, because the items are struct copies.
        /// </summary>
        public List<ProviderRateModifierModel> Get()
        {
            return ModifiersPool.Where(item => !item.ForDelete).ToList();
        }

        /// <summary>
        /// Recomputes commonIndex after every add. FindIndex returns the first match, so a later
        /// common modifier does not replace an earlier one.
        /// </summary>
        public void Add(ProviderRateModifierModel model)
        {
            ModifiersPool.Add(model);
            commonIndex = ModifiersPool.FindIndex(x => x.IsCommon);
        }

        /// <summary>
        /// Example: common rate 2.00, another modifier at 3.00, CustomSeconds 30. The other
        /// modifier gets Rate2 1.50 and Factor 1.5; the common one gets Rate2 1.00 and Factor 1.
        /// </summary>
        public void CalculateRate()
        {
            // No calculation for miss data
            if (ModifiersPool.Count == 0)
            {
                return;
            }

            // If no modifier is common, FirstOrDefault returns a default struct whose Rate is 0.
            var comRate = ModifiersPool.FirstOrDefault(x => x.IsCommon).Rate;

            var newList = new List<ProviderRateModifierModel>();

            foreach (var item in ModifiersPool)
            {
                // The loop variable cannot be modified, so each struct is copied, changed and
                // added to newList.
                var v = item;

                // Soft-deleted modifiers that are not common are copied unchanged. The common one
                // is recalculated even when its ForDelete is set.
                if (!v.IsCommon && !v.ForDelete)
                {
                    v.Rate2 = (v.Rate * CustomSeconds) / 60;
                    // A zero common rate is replaced by 1 to avoid dividing by zero; the Factor
                    // then equals the modifier's own rate.
                    v.Factor = v.Rate / (comRate == 0 ? 1 : comRate);
                }
                else if (v.IsCommon)
                {
                    v.Rate2 = (v.Rate * CustomSeconds) / 60;
                    v.Factor = 1;
                }

                newList.Add(v);
            }

            // Replacing the list is what stores the updated copies; changing the struct copies
            // alone would leave the pool as it was.
            ModifiersPool = newList;
        }
    }

    /// <summary>
    /// Service rate settings
    /// </summary>
    public class ServiceRateSettingsModel
    {
        /// <summary>
        /// SettingsPool holds the settings rows for PlaneID, and ModifiersPool maps an integer key
        /// to its processor.
        /// </summary>
        public int PlaneID { get; set; }
        public List<ProviderRateSettingsModel> SettingsPool { get; set; }
        public Dictionary<int, ProviderRatesModifiersProcessor> ModifiersPool { get; set; }

        /// <summary>
        /// Both collections start empty, so entries can be added directly.
        /// </summary>
        public ServiceRateSettingsModel()
        {
            SettingsPool = new List<ProviderRateSettingsModel>();
            ModifiersPool = new Dictionary<int, ProviderRatesModifiersProcessor>();
        }
    }
}
