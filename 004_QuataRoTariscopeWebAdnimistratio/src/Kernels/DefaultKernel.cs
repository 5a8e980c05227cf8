/*
 * Prices one call from state stored by SetArguments, so SetDAL, SetTracer and SetArguments must
 * run before any Rate method. Unanswered calls cost nothing; imported calls keep the initial cost
 * or take a service factor and may post it to an account. Internal, outgoing and incoming calls go
 * through WriteCost, which loads rate settings, adjusts the billed duration, prices it flat or in
 * usage stages, adds a connection cost, rounds, enforces a minimum and may post to the account.
 * WriteCost changes _CallSeconds in place, so a later Rate call on the same instance sees the
 * adjusted duration.
 */
using System;
using System.Threading.Tasks;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Kernels
{
    internal class DefaultKernel : IBillingKernel
    {
        public Task<RateResult> RateNotAswered()
        {
            return Task.Factory.StartNew(() =>
              {
                  return new RateResult() { Cost = 0M, TarifValue = 0M };
              });
        }

        public async Task<RateResult> RateImported()
        {

            var result = new RateResult() { Cost = _InitialCost };
            var ServiceName = "Import";
            // The factor is looked up for the receiving abonent on incoming calls and for the
            // calling abonent in every other direction.
            var factor = await DataAccess.GetFactorForServiceAsync(Direction == CallDirection.Incoming ? _ToAbonentID : _FromAbonentID,
                                                          ServiceName);
            // Both branches leave the initial cost in Cost2; with a factor, Cost is replaced by
            // the factor value itself rather than multiplied, so factor 0.50 on an initial cost of
            // 3.00 gives Cost 0.50.
            if (factor.HasValue)
            {
                result.Cost2 = result.Cost;
                result.Cost = result.Cost = factor.Value;
            }
            else
                result.Cost2 = result.Cost;

            // Posting needs UpdateAccounts; internal, transit and outgoing calls charge a positive
            // FromAbonentID, incoming calls charge a positive ToAbonentID, and any other
            // combination posts nothing, with the unadjusted duration as usage.
            if (this.UpdateAccounts)
                if ((_FromAbonentID > 0 && (
                    Direction == CallDirection.Internal ||
                    Direction == CallDirection.Transit ||
                    Direction == CallDirection.Outgoing)
                ))
                {
                    var account = await DataAccess.GetAccountHistoryRecordAsync(_FromAbonentID, ServiceName, _CallDateTime, null);
                    await DataAccess.AddCostToAccountAsync(account.ID, _CallSeconds, result.Cost);
                }
                else if (_ToAbonentID > 0 &&
                        Direction == CallDirection.Incoming
                    )
                {
                    var account = await DataAccess.GetAccountHistoryRecordAsync(_ToAbonentID, ServiceName, _CallDateTime, null);
                    await DataAccess.AddCostToAccountAsync(account.ID, _CallSeconds, result.Cost);
                }
            return result;
        }
        /// <summary>
        /// Internal calls use the internal rate ID and the internal settings lookup, charged to the
        /// originating abonent and plan.
        /// </summary>
        public Task<RateResult> RateInternal()
        {
            return WriteCost(_FromAbonentID, _InternalRateID, _FromPlanID, _Originator, true);
        }

        /// <summary>
        /// Outgoing calls use ToRateID with the originating abonent, its plan and the Originator
        /// number; incoming calls below mirror this with the terminating side.
        /// </summary>
        public Task<RateResult> RateOutgoing()
        {
            return WriteCost(_FromAbonentID, ToRateID, _FromPlanID, _Originator, false);
        }

        public Task<RateResult> RateIncoming()
        {
            return WriteCost(_ToAbonentID, FromRateID, _ToPlanID, _Terminator, false);
        }

        public void SetDAL(IDataAccess DataAccess)
        {
            this.DataAccess = DataAccess;
        }

        public void SetTracer(ITracer Tracer)
        {
            this.Tracer = Tracer;
        }

        /// <summary>
        /// Overwrites every per-call field without validation; set it again before each Rate call,
        /// since WriteCost mutates the stored duration.
        /// </summary>
        public void SetArguments(bool UpdateAccounts, int FromAbonentID, int ToAbonentID, int? FromRateID, int? ToRateID, int InternalRateID, int FromPlanID, int ToPlanID, DateTime CallDateTime, int CallSeconds, string Originator, string Terminator, int PBXID, decimal InitialCost, CallDirection Direction)
        {
            this.UpdateAccounts = UpdateAccounts;
            this._FromAbonentID = FromAbonentID;
            this._ToAbonentID = ToAbonentID;
            this.FromRateID = FromRateID;
            this.ToRateID = ToRateID;
            this._InternalRateID = InternalRateID;
            this._FromPlanID = FromPlanID;
            this._ToPlanID = ToPlanID;
            this._CallDateTime = CallDateTime;
            this._CallSeconds = CallSeconds;
            this._Originator = Originator;
            this._Terminator = Terminator;
            this._PBXID = PBXID;
            this._InitialCost = InitialCost;
            this.Direction = Direction;
        }

        #region Fields
        private IDataAccess DataAccess;
        private ITracer Tracer;
        private bool UpdateAccounts;
        private int _FromAbonentID;
        private int _ToAbonentID;
        private int? FromRateID;
        private int? ToRateID;
        private int _InternalRateID;
        private int _FromPlanID;
        private int _ToPlanID;
        private DateTime _CallDateTime;
        private int _CallSeconds;
        private string _Originator, _Terminator;
        private int _PBXID;
        private decimal _InitialCost;
        private CallDirection Direction;
        #endregion

        #region Helper functions
        private async Task<RateResult> WriteCost(
            int AbonentID,
            int? RateID,
            int PlanID,
            string Telephone,
            bool IsInternal)
        {

            var EmptyResult = new RateResult() { Cost = 0, TarifValue = 0 };

            //Determine the Call Provider ID and Call Day Type
            var ProviderID = 0;
            // Without a rate ID, the provider stays 0, the day type stays 1 and the settings are
            // fetched for rate setting 1.
            var DayType = 1;
            var AccountHistory = new AccountHistoryData();
            if (RateID.HasValue)
            {
                ProviderID = await DataAccess.GetCallProviderIDForRateSettingAsync(RateID.Value);
                DayType = await DataAccess.GetDayTypeAsync(ProviderID, _CallDateTime);
            }
            //Get Plan Settings
            RateSettingsFullData Settings;
            if (IsInternal)
                Settings = await DataAccess.GetRateFullSettingsForInternalAsync(PlanID,
                                                                                RateID ?? 1,
                                                                                _CallDateTime, DayType);
            else
                Settings = await DataAccess.GetRateFullSettingsAsync(PlanID,
                                                                     RateID ?? 1,
                                                                     _CallDateTime, DayType);


            // A missing record date, or one after the call, makes the rate unusable: an error is
            // traced and zero is returned with nothing posted.
            if (Settings.RecDate == null || Settings.RecDate.Value > _CallDateTime)
            {
                Tracer.Log(BillingStepsEnum.TelephoneRateDate, StepResultsEnum.Error);
                return EmptyResult;
            }

            // A zero or negative rate value likewise yields a traced error and zero cost.
            if (Settings.RateValue <= 0)
            {
                Tracer.Log(BillingStepsEnum.TelephoneRateValue, StepResultsEnum.Error);
                return EmptyResult;
            }


            //Get Abonent Account History if needed
            if (Settings.UseAccounts)
            {
                // The DN ID narrows the account record only when the settings use DNs; without
                // UseAccounts, AccountHistory stays the empty instance created above.
                int? DNID = Settings.DNs ? await DataAccess.GetDNIDAsync(AbonentID, Telephone, _CallDateTime, _PBXID) : (int?)null;
                AccountHistory =
                    await DataAccess.GetAccountHistoryRecordAsync(AbonentID, Settings.GetAccountDescription(), _CallDateTime, DNID);

            }

            //Make rates convertions if needed

            if (Settings.RateFactor.HasValue)
            {
                // A rate factor replaces the rate value outright and later switches the minimum
                // cost to MinimumCostFactor.
                Settings.RateValue = Settings.RateFactor.Value;
            }

            //Correct Call time
            _CallSeconds -= Settings.SubstractSeconds;
            // Duration steps run in order: subtract, clamp at zero, zero out inside free time,
            // raise to the minimum, then round. With SubstractSeconds 5, FreeSeconds 10,
            // MinimalDuration 30 and RoundToSeconds 60, a 95 s call becomes 90, then 120 when
            // rounding up or 60 when rounding down; a 12 s call becomes 7, then 0, then 30, then
            // 60 when rounding up.
            if (_CallSeconds < 0) _CallSeconds = 0;

            // Free time
            if (Settings.FreeSeconds > _CallSeconds)
                _CallSeconds = 0;

            //Minimal duration
            if (_CallSeconds < Settings.MinimalDuration)
                _CallSeconds = Settings.MinimalDuration;
            //round to ...sec
            if (Settings.RoundDurationDown)
            {
                // RoundToSeconds must be non-zero, since integer modulo by zero throws
                // DivideByZeroException.
                if (_CallSeconds % Settings.RoundToSeconds != 0)
                    _CallSeconds = (_CallSeconds / Settings.RoundToSeconds) * Settings.RoundToSeconds;
            }
            else
            {
                if (_CallSeconds % Settings.RoundToSeconds != 0)
                    _CallSeconds = (_CallSeconds / Settings.RoundToSeconds) * Settings.RoundToSeconds + Settings.RoundToSeconds;
            }





            // The rate is converted to the main currency at the call date before pricing; the
            // connection costs and their bound are converted separately below.
            Settings.RateValue = await DataAccess.ConvertToMainCurrency(_CallDateTime, Settings.CurrencyID, Settings.RateValue);


            //Calculate
            decimal Cost;
            // Stages apply only when they exist and accounts or per-call stages are in use;
            // otherwise pricing is flat per minute, so a rate of 1.20 for 90 s gives 1.80.
            if (Settings.ExistStages && (Settings.UseAccounts || Settings.SingleCallStages))
            {
                //The rate use stages
                decimal tempCost = 0;
                long tempCallSeconds = _CallSeconds;

                // Per-call stages count from zero rather than from the account's accumulated
                // usage.
                if (Settings.SingleCallStages)
                    AccountHistory.Usage = 0;

                // Each pass fetches the stage for the current usage, bills up to its MaxAmount at
                // RateValue/60 times the stage factor, and advances usage. With rate 1.20, usage 0
                // and 120 s, a first stage of MaxAmount 60 and factor 1 bills 1.20 and sets usage
                // to 60; an open stage then bills the remaining 60 s for another 1.20, for 2.40 in
                // total.
                while (tempCallSeconds > 0)
                {
                    var stage = await DataAccess.GetRateStageSettingAsync(Settings.RateSettingsID, AccountHistory.Usage);
                    // The open-ended stage bills all remaining seconds at the plain rate, without
                    // a stage factor, and ends the loop.
                    if (stage.MaxAmount == null)
                    {
                        // This adds the rest to the cost gathered from earlier stages.
                        tempCost += Settings.RateValue / 60M * tempCallSeconds;
                        break;
                    }
                    else
                    {

                        tempCost += Settings.RateValue / 60M * (stage.MaxAmount.Value < tempCallSeconds + AccountHistory.Usage ?
                                stage.MaxAmount.Value - AccountHistory.Usage : tempCallSeconds) * stage.Factor;

                        var last = tempCallSeconds;
                        tempCallSeconds = tempCallSeconds - (stage.MaxAmount.Value - AccountHistory.Usage);
                        AccountHistory.Usage += last + AccountHistory.Usage > stage.MaxAmount.Value ? stage.MaxAmount.Value - AccountHistory.Usage : last;

                    }
                }
                Cost = tempCost;
            }
            else
                Cost = Settings.RateValue / 60M * _CallSeconds;


            decimal tempCost2 = Cost;
            // A cost at or above the converted bound adds ConnectionCostAfter, and a lower one
            // adds ConnectionCostBefore; a bound of 1.00 with a cost of 2.40 takes the after
            // charge.
            if (Cost >= await DataAccess.ConvertToMainCurrency(_CallDateTime, Settings.CurrencyID, Settings.ConnectionCostBound))
                Cost = tempCost2 + await DataAccess.ConvertToMainCurrency(_CallDateTime, Settings.CurrencyID, Settings.ConnectionCostAfter);
            else
                Cost = tempCost2 + await DataAccess.ConvertToMainCurrency(_CallDateTime, Settings.CurrencyID, Settings.ConnectionCostBefore);

            // RoundCostDown selects banker's rounding, otherwise midpoints go away from zero, so
            // 2.345 rounded to two places gives 2.34 or 2.35.
            Cost = decimal.Round(Cost, Settings.RoundCostTo, Settings.RoundCostDown ? MidpointRounding.ToEven : MidpointRounding.AwayFromZero);
            // The minimum applies after rounding, so it is returned exactly as configured.
            if (Settings.RateFactor.HasValue)
            {
                if (Cost < Settings.MinimumCostFactor) Cost = Settings.MinimumCostFactor;
            }
            else
            {
                if (Cost < Settings.MinimumCost) Cost = Settings.MinimumCost;
            }


            //Write Cost

            if (this.UpdateAccounts && Settings.UseAccounts)
                await DataAccess.AddCostToAccountAsync(AccountHistory.ID, _CallSeconds, Cost);

            // The record is written only when accounts are updated and used.
            return new RateResult() { Cost = Cost, TarifValue = Settings.RateValue, RateSettingsID = Settings.RateSettingsID, ProviderID = ProviderID };
        }


        #endregion
    }
}
