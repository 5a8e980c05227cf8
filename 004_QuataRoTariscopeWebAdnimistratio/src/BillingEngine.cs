/*
 * Re-rates one recorded call from its id and writes the new figures back through the data-access
 * layer, recording every step in a tracer whose data is returned with the result. TarifCallAsync
 * loads the settings, the call, its PBX and its destination numbers, then backs out the cost and
 * limit totals booked by an earlier rating. TariffCall then derives direction, call type,
 * providers, abonents and telephone rates and asks a kernel for a primary and an optional
 * secondary cost. Settings, PBX rows and telephone ids are held in a distributed cache when one is
 * given. Several steps rewrite the shared DestinationsData in place, so the order of calls
 * matters.
 */
using Microsoft.Extensions.Caching.Distributed;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Extensions;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Kernels;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling
{
    /// <summary>
    /// One instance holds one tracer, and each TarifCallAsync resets it, so an instance carries the
    /// trace of one call at a time.
    /// </summary>
    public class BillingEngine
    {
        /// <summary>
        /// Cache key formats. The PBX key takes the PBX id; the telephone key takes the number and
        /// then the provider id, so number "5551234" with provider 3 gives
        /// "be_telephone_5551234_3".
        /// </summary>
        private const string PBX_KEY = "be_pbx_{0}";
        private const string CONSTANT_SETTINGS_KEY = "be_constant_settings";
        private const string TELEPHONE_KEY = "be_telephone_{0}_{1}";

        /// <summary>
        /// Store times handed to the cache Set extension, whose unit that extension decides.
        /// Settings and PBX rows use the longer time and telephone ids the shorter one.
        /// </summary>
        private const int LONG_STORE_TIME = 60;
        private const int SHORT_STORE_TIME = 30;

        private readonly IDistributedCache Cache;
        private readonly IDataAccessFactory DataAccessFactory;
        private readonly ITracer Tracer;
        /// <summary>
        /// True only when a cache was passed in. Every cache read and write checks it, so with a
        /// null cache every lookup goes straight to the data layer.
        /// </summary>
        private readonly bool HasInMemoryCache;

        /// <summary>
        /// Without a distributed cache; Trace picks the recording tracer over the silent one.
        /// </summary>
        public BillingEngine(IDataAccessFactory DataAccessFactory, bool Trace)
            : this(null, DataAccessFactory, Trace ? new Tracers.SimpleTracer() : new Tracers.EmptyTracer()) { }

        /// <summary>
        /// Cache may be null, as the first constructor passes. DataAccessFactory.Instance() is
        /// called again at each data step rather than being stored here.
        /// </summary>
        public BillingEngine(IDistributedCache Cache, IDataAccessFactory DataAccessFactory, ITracer Tracer)
        {
            this.Cache = Cache;
            this.DataAccessFactory = DataAccessFactory;
            this.Tracer = Tracer;
            this.HasInMemoryCache = this.Cache != null;
        }

        public async Task<TarifficationResult> TarifCallAsync(long CallID)
        {
            // Reset before BeginTrace clears the entries left by the previous call on this
            // instance, so the returned trace starts here.
            Tracer.Reset();
            Tracer.BeginTrace();

            try
            {
                // If loading fails, LoadSettings logs and returns null, and reading LockDate then
                // throws into the outer catch, which ends in the generic failure result.
                var Settings = await LoadSettings();

                // Rating is refused while the local clock is earlier than LockDate. The call then
                // returns IsSuccess false with a MonthLocked entry, and nothing beyond the
                // settings is read or written.
                if (DateTime.Now < Settings.LockDate)
                {
                    Tracer.Log(BillingStepsEnum.MonthLocked, StepResultsEnum.Error);
                    Tracer.EndTrace();

                    return new TarifficationResult
                    {
                        IsSuccess = false,
                        TraceData = Tracer.GetTraceData().ToList(),
                        ElapsedTime = Tracer.GetElapsedTime()
                    };
                }

                // A missing call comes back as null after a NotFound entry; reading PBXID then
                // throws, and the outer catch returns failure.
                var call = await LoadCallData(CallID);

                var pbx = await LoadPBXData(call.PBXID);

                // The country code is used by the call-type tests in GetProviderAndCallType and by
                // ToE164. Without it the call stops here with a CountryCode error before any
                // totals are touched.
                if (String.IsNullOrWhiteSpace(pbx.CountryCode))
                {
                    Tracer.Log(BillingStepsEnum.CountryCode, StepResultsEnum.Error);
                    Tracer.EndTrace();

                    return new TarifficationResult
                    {
                        IsSuccess = false,
                        TraceData = Tracer.GetTraceData().ToList(),
                        ElapsedTime = Tracer.GetElapsedTime()
                    };
                }

                var destinations = await LoadDestinationsData(CallID);

                // Both reversals work from the figures stored on the call by its previous rating
                // (Cost, Cost2, tariff setting ids, abonent ids). They take those amounts out of
                // abonent totals before the kernel and AddLimiting book the new ones.
                await RemoveCost(Settings, destinations, call);
                await RemoveLimiting(Settings, destinations, call);

                // TariffCall may rewrite Destinations.OriginalCLID and OriginalDialnumber through
                // CLID extension, access-code stripping and saved prefix results. The destination
                // ids below are therefore looked up afterwards, so they match the numbers that
                // UpdateCall stores.
                var updated = await TariffCall(Settings, call, destinations, pbx);

                destinations.OriginalCLIDID = await DataAccessFactory.Instance().GetDestinationIDAsync(destinations.OriginalCLID);
                destinations.OriginalDialnumberID = await DataAccessFactory.Instance().GetDestinationIDAsync(destinations.OriginalDialnumber);

                // Only the final write decides IsSuccess. Most earlier sub-steps catch their own
                // exceptions and leave just a trace entry, so a partial rating can still report
                // success.
                var ok = await UpdateCall(updated, destinations);

                Tracer.EndTrace();
                return new TarifficationResult
                {
                    IsSuccess = ok,
                    TraceData = Tracer.GetTraceData().ToList(),
                    ElapsedTime = Tracer.GetElapsedTime()
                };
            }
            catch { }

            // Reached only when something in the try throws outside the per-step handlers, such as
            // a null call or null settings. That exception is not logged, so the trace simply ends
            // at the last recorded step.
            Tracer.EndTrace();

            return new TarifficationResult
            {
                IsSuccess = false,
                TraceData = Tracer.GetTraceData().ToList(),
                ElapsedTime = Tracer.GetElapsedTime()
            };
        }

        /// <summary>
        /// Reads the settings from the cache under one fixed key, falls back to the data layer, and
        /// writes the loaded value back for LONG_STORE_TIME. Any exception, including a cache
        /// failure, is logged and gives null.
        /// </summary>
        private async Task<ConstantSettings> LoadSettings()
        {
            try
            {
                ConstantSettings Settings = null;

                if (this.HasInMemoryCache)
                {
                    Settings = await Cache.Get<ConstantSettings>(CONSTANT_SETTINGS_KEY);
                }

                if (Settings == null)
                {
                    Settings = await DataAccessFactory.Instance().GetConstantSettingsAsync();

                    if (this.HasInMemoryCache)
                    {
                        await Cache.Set(CONSTANT_SETTINGS_KEY, Settings, LONG_STORE_TIME);
                    }
                }

                Tracer.Log(BillingStepsEnum.LoadConstantSettings, StepResultsEnum.Success);
                return Settings;
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.LoadConstantSettings, StepResultsEnum.Exception, ex);
            }

            return null;
        }

        /// <summary>
        /// Returns the call row or null, and traces either outcome with the id. An exception also
        /// yields null, so callers can tell a missing row from a failed read only through the
        /// trace.
        /// </summary>
        private async Task<CallData> LoadCallData(long CallID)
        {
            try
            {
                var Call = await DataAccessFactory.Instance().GetCallDataAsync(CallID);

                if (Call == null)
                {
                    Tracer.Log(BillingStepsEnum.LoadCallData, StepResultsEnum.NotFound, CallID);
                }
                else
                {
                    Tracer.Log(BillingStepsEnum.LoadCallData, StepResultsEnum.Found, CallID);
                }

                return Call;
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.LoadCallData, StepResultsEnum.Exception, ex);
            }

            return null;
        }

        /// <summary>
        /// A null result is logged as Error rather than NotFound. The returned object is changed by
        /// later steps and finally passed to UpdateCall.
        /// </summary>
        private async Task<DestinationsData> LoadDestinationsData(long CallID)
        {
            try
            {
                var DestinationsData = await DataAccessFactory.Instance().GetDestinationsDataAsync(CallID);

                if (DestinationsData == null)
                {
                    Tracer.Log(BillingStepsEnum.LoadCallDestinations, StepResultsEnum.Error);
                }
                else
                {
                    Tracer.Log(BillingStepsEnum.LoadCallDestinations, StepResultsEnum.Success);
                }

                return DestinationsData;
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.LoadCallDestinations, StepResultsEnum.Exception, ex);
            }

            return null;
        }

        /// <summary>
        /// PBX rows are cached per id, and only a non-null row is written back, so a missing PBX is
        /// queried again on every call. The Success entry carries the PBX id.
        /// </summary>
        private async Task<PBXData> LoadPBXData(int PBXID)
        {
            try
            {
                PBXData pbx = null;

                if (this.HasInMemoryCache)
                {
                    pbx = await Cache.Get<PBXData>(String.Format(PBX_KEY, PBXID));
                }

                if (pbx == null)
                {
                    pbx = await DataAccessFactory.Instance().GetPBXDataAsync(PBXID);
                    if (pbx != null && this.HasInMemoryCache)
                    {
                        await Cache.Set(String.Format(PBX_KEY, PBXID), pbx, LONG_STORE_TIME);
                    }
                }

                if (pbx == null)
                {
                    Tracer.Log(BillingStepsEnum.LoadPBXSettings, StepResultsEnum.Error);
                }
                else
                {
                    Tracer.Log(BillingStepsEnum.LoadPBXSettings, StepResultsEnum.Success, pbx.ID);
                }

                return pbx;
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.LoadPBXSettings, StepResultsEnum.Exception, ex);
            }

            return null;
        }

        /// <summary>
        /// This is the one write of the rating. An exception is logged under UpdateCall and turned
        /// into false.
        /// </summary>
        private async Task<bool> UpdateCall(UpdatedCallData Updated, DestinationsData Destinations)
        {
            try
            {
                await DataAccessFactory.Instance().UpdateCallAsync(Updated, Destinations);

                Tracer.Log(BillingStepsEnum.UpdateCall, StepResultsEnum.Success);
                return true;
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.UpdateCall, StepResultsEnum.Exception, ex);
            }

            return false;
        }

        /// <summary>
        /// Runs in order: the trunk lookup (which extends the CLID and strips access codes on
        /// Destinations), prefix rules on the resulting numbers, abonents, telephone rates, the
        /// category override, primary rating with limit booking, and the optional secondary rating.
        /// Exceptions not caught by a sub-step propagate to TarifCallAsync.
        /// </summary>
        private async Task<UpdatedCallData> TariffCall(ConstantSettings Settings, CallData Call, DestinationsData Destinations, PBXData PBX)
        {
            var ProviderCallTypeCallDirection = await GetProviderAndCallType(Settings, Destinations, PBX);

            // Prefix rules see the numbers already rewritten by GetProviderAndCallType. When a
            // rule has IsSave set, they can also save their own rewritten numbers back into
            // Destinations.
            var Prefixes = await ProcessPrefixes(Destinations, Call, PBX);

            // Providers found by prefix rules replace the trunk's primary providers. The secondary
            // providers (the ID2 fields) always come from the trunk.
            if (Prefixes.IncomingProviderID != null)
            {
                ProviderCallTypeCallDirection.ProviderIncomingID = Prefixes.IncomingProviderID;
            }

            if (Prefixes.OutgoingProviderID != null)
            {
                ProviderCallTypeCallDirection.ProviderOutgoingID = Prefixes.OutgoingProviderID.Value;
            }

            // GetAbonents branches on PrevDirection from the trunk lookup and reads Destinations
            // as left by prefix processing.
            var Abonents = await GetAbonents(ProviderCallTypeCallDirection, Call, Destinations, PBX);

            // When the prefix rules changed the dialled number without saving it, the call type is
            // derived again from the final numbers. If IsSave already wrote the new number into
            // Destinations, the two are equal and this is skipped. The shallow copy takes the
            // second pass's rewrites, and only its CallType is kept; direction and providers stay
            // from the first pass.
            if (Destinations.OriginalDialnumber != Prefixes.FinalDialnumber)
            {
                var Destinations2 = Destinations.ShallowCopy();
                Destinations2.OriginalDialnumber = Prefixes.FinalDialnumber;
                Destinations2.OriginalCLID = Prefixes.FinalCLID;

                ProviderCallTypeCallDirection.CallType = (await GetProviderAndCallType(Settings, Destinations2, PBX)).CallType;
            }

            // The primary telephone lookup uses the primary providers, which the prefix results
            // above may have replaced.
            Tracer.Log(BillingStepsEnum.BeginLoadPrimaryTelephones, StepResultsEnum.Success);
            var primaryTelephones = await GetTelephones(Settings, ProviderCallTypeCallDirection.ProviderIncomingID, ProviderCallTypeCallDirection.ProviderOutgoingID, Prefixes, ProviderCallTypeCallDirection, PBX);

            // A call type known from the matched telephone's rate settings overrides the trunk or
            // number-based type. Unknown leaves the type unchanged.
            if (primaryTelephones.CallType != EnumCallType.Unknown && primaryTelephones.CallType != ProviderCallTypeCallDirection.CallType)
            {
                ProviderCallTypeCallDirection.CallType = primaryTelephones.CallType;
            }

            // May replace primaryTelephones.CategoryID in place. That category then feeds
            // AddLimiting and the stored CategoryID.
            await UpdateAbonentOverridedCategory(ProviderCallTypeCallDirection, Abonents, primaryTelephones, Prefixes);

            var primary = await PrimaryRateCall(Settings, ProviderCallTypeCallDirection, Call, Abonents, primaryTelephones, Destinations, PBX);
            // Limits are booked with the primary cost only, after RemoveLimiting has backed out
            // the previous booking.
            await AddLimiting(Settings, ProviderCallTypeCallDirection, PBX, Abonents, primaryTelephones, Destinations, primary, Call);

            // Stays a default RateResult when secondary rating is off or no secondary provider
            // exists, so Cost2 and RateSettingID2 keep its defaults.
            RateResult secondary = new RateResult();

            // Tariffication acts as a level. Below 1 nothing is rated (see PrimaryRateCall), 1
            // rates the primary side only, and 2 or more also rates the secondary side.
            if (Settings.Tariffication >= 2)
            {
                // Secondary rating needs at least one trunk-level secondary provider. The
                // secondary telephone lookup uses those ids with the same prefix results.
                if (ProviderCallTypeCallDirection.ProviderIncomingID2 != null || ProviderCallTypeCallDirection.ProviderOutgoingID2 != null)
                {
                    Tracer.Log(BillingStepsEnum.BeginLoadSecondaryTelephones, StepResultsEnum.Success);
                    var secondaryTelephones = await GetTelephones(Settings, ProviderCallTypeCallDirection.ProviderIncomingID2, ProviderCallTypeCallDirection.ProviderOutgoingID2, Prefixes, ProviderCallTypeCallDirection, PBX);

                    // SecondaryRateCall moves its cost into Cost2, and Cost2 and RateSettingsID
                    // are the only fields taken from it below.
                    secondary = await SecondaryRateCall(Settings, ProviderCallTypeCallDirection, Call, Abonents, secondaryTelephones, Destinations, PBX);
                }
                else
                {
                    Tracer.Log(BillingStepsEnum.SecondaryCallRate, StepResultsEnum.NotFound);
                }
            }
            else
            {
                Tracer.Log(BillingStepsEnum.SecondaryCallRate, StepResultsEnum.Disabled);
            }

            // Combines the primary rating (Cost, Tarif, RateSettingID, providers) with only Cost2
            // and RateSettingID2 from the secondary one. An Unknown call type keeps the type
            // already stored on the call. Abonent and telephone ids pass through NullIf(0), while
            // the telephone rate ids go through as they are.
            return new UpdatedCallData
            {
                Cost = primary.Cost,
                Cost2 = secondary.Cost2,
                Tarif = primary.TarifValue,
                AccessCode = ProviderCallTypeCallDirection.AccessCode,
                CallID = Call.ID,
                CallType = ProviderCallTypeCallDirection.CallType != EnumCallType.Unknown ? ProviderCallTypeCallDirection.CallType : Call.CallType,
                Direction = ProviderCallTypeCallDirection.Direction,
                CategoryID = primaryTelephones.CategoryID,
                CLID = Destinations.OriginalCLID,
                Dialnumber = Destinations.OriginalDialnumber,
                FromAbonentID = Abonents.FromAbonentID.NullIf(0),
                FromAbonentPlanID = Abonents.FromAbonentPlanID.NullIf(0),
                ToAbonentID = Abonents.ToAbonentID.NullIf(0),
                ToAbonentPlanID = Abonents.ToAbonentPlanID.NullIf(0),
                FromTelephoneID = primaryTelephones.FromTelephoneID.NullIf(0),
                FromTelephonRateID = primaryTelephones.FromTelephonRateID,
                ToTelephoneID = primaryTelephones.ToTelephoneID.NullIf(0),
                ToTelephonRateID = primaryTelephones.ToTelephonRateID,
                RateSettingID = primary.RateSettingsID,
                RateSettingID2 = secondary.RateSettingsID,
                ProviderID = primary.ProviderID,
                ProviderID2 = primary.ProviderID2
            };
        }

        /// <summary>
        /// When Limiting is positive, books the new primary cost and the call seconds against
        /// limits. An incoming call books against the called abonent and the originator party;
        /// every other direction books against the calling abonent and the terminator party.
        /// Abonent ids are passed as computed, which can be 0 or -1 when none was found.
        /// </summary>
        private async Task AddLimiting(ConstantSettings Settings, ProviderAndCallTypeResult CallData, PBXData PBX, AbonentResult Abonents, TelephonesResult Telephones, DestinationsData Destinations, RateResult Primary, CallData Call)
        {
            try
            {
                // Limiting is also passed on to the data layer as its value, and any positive
                // value turns booking on.
                if (Settings.Limiting > 0)
                {
                    if (CallData.Direction == CallDirection.Incoming)
                    {
                        await DataAccessFactory.Instance().AddLimitingAsync(PBX.ID, Abonents.ToAbonentID, Telephones.CategoryID, Destinations.Originator, Primary.Cost, Call.CallSeconds, Settings.Limiting);
                    }
                    else
                    {
                        await DataAccessFactory.Instance().AddLimitingAsync(PBX.ID, Abonents.FromAbonentID, Telephones.CategoryID, Destinations.Terminator, Primary.Cost, Call.CallSeconds, Settings.Limiting);
                    }

                    Tracer.Log(BillingStepsEnum.UpdateAbonentDebits, StepResultsEnum.Success);
                    return;
                }

                Tracer.Log(BillingStepsEnum.UpdateAbonentDebits, StepResultsEnum.Disabled);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.UpdateAbonentDebits, StepResultsEnum.Exception, ex);
            }
        }

        /// <summary>
        /// Works from values stored on the call row (PBXID, CategoryID, Cost, abonent ids) rather
        /// than freshly computed ones, so the reversal follows the call's previous rating.
        /// </summary>
        private async Task RemoveLimiting(ConstantSettings Settings, DestinationsData Destinations, CallData Call)
        {
            try
            {
                if (Settings.Limiting > 0)
                {
                    // Limits are only reversed for answered calls that were already rated with a
                    // positive cost. Except on incoming calls, the caller side takes precedence: if
                    // FromAbonentID is set, the called abonent is never touched.
                    if (Call.TarifSettingID > 0 && Call.Cost > 0 && Call.RecType != RecordTypeEnum.NotAnswered)
                    {
                        if (Call.FromAbonentID != null && Call.Direction != CallDirection.Incoming)
                        {
                            await DataAccessFactory.Instance().RemoveLimitingAsync(Call.PBXID, Call.FromAbonentID.Value, Call.CategoryID, Destinations.Terminator, Call.Cost.GetValueOrDefault(), Call.CallSeconds, Settings.Limiting);
                        }
                        else if (Call.ToAbonentID != null)
                        {
                            await DataAccessFactory.Instance().RemoveLimitingAsync(Call.PBXID, Call.ToAbonentID.Value, Call.CategoryID, Destinations.Originator, Call.Cost.GetValueOrDefault(), Call.CallSeconds, Settings.Limiting);
                        }
                    }

                    // Success is logged even when the conditions above matched no abonent and
                    // nothing was reversed.
                    Tracer.Log(BillingStepsEnum.UpdateAbonentDebits, StepResultsEnum.Success);
                    return;
                }

                Tracer.Log(BillingStepsEnum.UpdateAbonentDebits, StepResultsEnum.Disabled);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.UpdateAbonentDebits, StepResultsEnum.Exception, ex);
            }
        }

        /// <summary>
        /// With UpdateAccounts on, removes the previous rating's costs from abonent accounts. On
        /// incoming calls the primary Cost and TarifSettingID belong to the called abonent, and
        /// otherwise to the calling abonent; Cost2 with TarifSettingID2 belongs to the other side.
        /// Each removal needs both the abonent id and its tariff setting id. Example: an incoming
        /// call with FromAbonentID 5, ToAbonentID 8, TarifSettingID 3 and no TarifSettingID2 only
        /// has Cost removed from abonent 8.
        /// </summary>
        private async Task RemoveCost(ConstantSettings Settings, DestinationsData Destinations, CallData Call)
        {
            try
            {
                if (Settings.UpdateAccounts)
                {
                    if (Call.Direction == CallDirection.Incoming)
                    {
                        if (Call.FromAbonentID != null && Call.TarifSettingID2 != null)
                        {
                            await DataAccessFactory.Instance().RemoveCostAsync(Call.FromAbonentID.Value, Call.CallDateTime,
                                Call.Cost2.GetValueOrDefault(), Call.CallSeconds, Call.TarifSettingID2, Destinations.Originator, Call.PBXID);
                        }

                        if (Call.ToAbonentID != null && Call.TarifSettingID != null)
                        {
                            await DataAccessFactory.Instance().RemoveCostAsync(Call.ToAbonentID.Value, Call.CallDateTime,
                                Call.Cost.GetValueOrDefault(), Call.CallSeconds, Call.TarifSettingID, Destinations.Terminator, Call.PBXID);
                        }
                    }
                    else
                    {
                        if (Call.FromAbonentID != null && Call.TarifSettingID != null)
                        {
                            await DataAccessFactory.Instance().RemoveCostAsync(Call.FromAbonentID.Value, Call.CallDateTime,
                                Call.Cost.GetValueOrDefault(), Call.CallSeconds, Call.TarifSettingID, Destinations.Originator, Call.PBXID);
                        }

                        if (Call.ToAbonentID != null && Call.TarifSettingID2 != null)
                        {
                            await DataAccessFactory.Instance().RemoveCostAsync(Call.ToAbonentID.Value, Call.CallDateTime,
                                Call.Cost2.GetValueOrDefault(), Call.CallSeconds, Call.TarifSettingID2, Destinations.Terminator, Call.PBXID);
                        }
                    }

                    Tracer.Log(BillingStepsEnum.RemovePreviousCost, StepResultsEnum.Success);
                    return;
                }

                Tracer.Log(BillingStepsEnum.RemovePreviousCost, StepResultsEnum.Disabled);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.RemovePreviousCost, StepResultsEnum.Exception, ex);
            }
        }

        /// <summary>
        /// Applies only to outgoing calls with a positive caller abonent. An abonent-level category
        /// for the final dial number replaces the telephone's category. Every other path logs
        /// NotFound and leaves the category as it is.
        /// </summary>
        private async Task UpdateAbonentOverridedCategory(ProviderAndCallTypeResult CallData, AbonentResult Abonents, TelephonesResult Telephones, PrefixesResult Prefixes)
        {
            try
            {
                if (CallData.Direction == CallDirection.Outgoing)
                {
                    if (Abonents.FromAbonentID > 0)
                    {
                        var categoryID = await DataAccessFactory.Instance().GetAbonentCategoryAsync(Abonents.FromAbonentID, Prefixes.FinalDialnumber);

                        // A category of 1 or less counts as none found; a lookup that returns 1
                        // keeps the telephone's category.
                        if (categoryID > 1)
                        {
                            Telephones.CategoryID = categoryID;
                            Tracer.Log(BillingStepsEnum.GetCategoryOfAbonent, StepResultsEnum.Found, Telephones.CategoryID);
                            return;
                        }

                        Tracer.Log(BillingStepsEnum.GetCategoryOfAbonent, StepResultsEnum.NotFound);
                        return;
                    }
                }

                Tracer.Log(BillingStepsEnum.GetCategoryOfAbonent, StepResultsEnum.NotFound);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetCategoryOfAbonent, StepResultsEnum.Exception, ex);
            }
        }

        /// <summary>
        /// A kernel is created from the configured name for each rating and given the data layer,
        /// the shared tracer and the call's arguments before a rate method runs. The previous cost
        /// (Call.Cost, or 0 when null) is passed as well. Record type is checked before direction,
        /// so unanswered and imported calls use their own methods whatever their direction. Transit
        /// reaches the last branch and is rated as outgoing with the outgoing providers.
        /// </summary>
        private async Task<RateResult> PrimaryRateCall(ConstantSettings Settings, ProviderAndCallTypeResult CallData, CallData Call, AbonentResult Abonents, TelephonesResult Telephones, DestinationsData Destinations, PBXData PBX)
        {
            var result = new RateResult();

            try
            {
                if (Settings.Tariffication >= 1)
                {
                    IBillingKernel kernel = KernelFactory.Create(Settings.KernelName);

                    kernel.SetDAL(DataAccessFactory.Instance());
                    kernel.SetTracer(Tracer);
                    kernel.SetArguments(Settings.UpdateAccounts, Abonents.FromAbonentID, Abonents.ToAbonentID, Telephones.FromTelephonRateID, Telephones.ToTelephonRateID, PBX.InternalTarifID,
                        Abonents.FromAbonentPlanID, Abonents.ToAbonentPlanID, Call.CallDateTime, Call.CallSeconds, Destinations.Originator, Destinations.Terminator, PBX.ID, Call.Cost.GetValueOrDefault(), CallData.Direction);

                    Tracer.Log(BillingStepsEnum.LoadBillingKernel, StepResultsEnum.Success, Settings.KernelName);

                    if (Call.RecType == RecordTypeEnum.NotAnswered)
                    {
                        result = await kernel.RateNotAswered();
                    }
                    else if (Call.RecType == RecordTypeEnum.Imported)
                    {
                        result = await kernel.RateImported();
                    }
                    else if (CallData.Direction == CallDirection.Incoming)
                    {
                        result = await kernel.RateIncoming();

                        result.ProviderID = CallData.ProviderIncomingID;
                        result.ProviderID2 = CallData.ProviderIncomingID2;
                    }
                    else if (CallData.Direction == CallDirection.Internal)
                    {
                        result = await kernel.RateInternal();
                    }
                    else
                    {
                        result = await kernel.RateOutgoing();

                        result.ProviderID = CallData.ProviderOutgoingID;
                        result.ProviderID2 = CallData.ProviderOutgoingID2;
                    }

                    // Found means a positive TarifValue. A zero tariff is traced as NotFound, but
                    // the result is still returned and used.
                    Tracer.Log(BillingStepsEnum.PrimaryCallRate, result.TarifValue > 0 ? StepResultsEnum.Found : StepResultsEnum.NotFound, result.Cost);
                    return result;
                }

                // Below level 1 the empty RateResult is returned, so cost and tariff keep their
                // defaults.
                Tracer.Log(BillingStepsEnum.PrimaryCallRate, StepResultsEnum.Disabled);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.PrimaryCallRate, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Has no level check and no record-type branch. Incoming calls use RateIncoming and every
        /// other direction is rated as outgoing. Provider ids are not set on this result.
        /// </summary>
        private async Task<RateResult> SecondaryRateCall(ConstantSettings Settings, ProviderAndCallTypeResult CallData, CallData Call, AbonentResult Abonents, TelephonesResult Telephones, DestinationsData Destinations, PBXData PBX)
        {
            var result = new RateResult();

            try
            {
                IBillingKernel kernel = KernelFactory.Create(Settings.KernelName);

                kernel.SetDAL(DataAccessFactory.Instance());
                kernel.SetTracer(Tracer);
                kernel.SetArguments(Settings.UpdateAccounts, Abonents.FromAbonentID, Abonents.ToAbonentID, Telephones.FromTelephonRateID, Telephones.ToTelephonRateID, PBX.InternalTarifID,
                    Abonents.FromAbonentPlanID, Abonents.ToAbonentPlanID, Call.CallDateTime, Call.CallSeconds, Destinations.Originator, Destinations.Terminator, PBX.ID, Call.Cost.GetValueOrDefault(), CallData.Direction);

                Tracer.Log(BillingStepsEnum.LoadBillingKernel, StepResultsEnum.Success, Settings.KernelName);

                if (CallData.Direction == CallDirection.Incoming)
                {
                    result = await kernel.RateIncoming();
                }
                else
                {
                    result = await kernel.RateOutgoing();
                }

                // The secondary cost is carried in Cost2 and Cost is zeroed; TariffCall reads only
                // Cost2 and RateSettingsID from this result.
                result.Cost2 = result.Cost;
                result.Cost = 0;

                Tracer.Log(BillingStepsEnum.SecondaryCallRate, result.TarifValue > 0 ? StepResultsEnum.Success : StepResultsEnum.Error, result.Cost2);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.SecondaryCallRate, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Chooses which side to look up from PrevDirection, the direction before any linked-PBX
        /// override. Internal calls get category 1 with no lookup. Incoming calls resolve the final
        /// CLID with the incoming provider, transit calls resolve both sides, and outgoing calls
        /// (the remaining case) resolve the final dial number with the outgoing provider. A
        /// telephone that is not found gets id -1.
        /// </summary>
        private async Task<TelephonesResult> GetTelephones(ConstantSettings Settings, int? IncomingProviderID, int? OutgoingProviderID, PrefixesResult PrefixesData, ProviderAndCallTypeResult CallData, PBXData PBX)
        {
            var result = new TelephonesResult();

            try
            {
                if (CallData.PrevDirection == CallDirection.Internal)
                {
                    result.CategoryID = 1;
                }
                else if (CallData.PrevDirection == CallDirection.Incoming)
                {
                    var tel = await GetTelephone(Settings, IncomingProviderID, PrefixesData.FinalCLID, PBX);

                    result.FromTelephoneID = tel.TelephoneID.GetValueOrDefault(-1);
                    result.FromTelephonRateID = tel.TelephonRateID;
                    result.CategoryID = tel.CategoryID;
                    result.CallType = tel.CallType;
                }
                else if (CallData.PrevDirection == CallDirection.Transit)
                {
                    var tel1 = await GetTelephone(Settings, IncomingProviderID, PrefixesData.FinalCLID, PBX);
                    var tel2 = await GetTelephone(Settings, OutgoingProviderID, PrefixesData.FinalDialnumber, PBX);

                    result.FromTelephoneID = tel1.TelephoneID.GetValueOrDefault(-1);
                    result.CategoryID = tel1.CategoryID;

                    result.ToTelephoneID = tel2.TelephoneID.GetValueOrDefault(-1);
                    result.ToTelephonRateID = tel2.TelephonRateID;
                    result.CategoryID = tel2.CategoryID;
                    result.CallType = tel2.CallType;
                }
                else
                {
                    var tel = await GetTelephone(Settings, OutgoingProviderID, PrefixesData.FinalDialnumber, PBX);

                    result.ToTelephoneID = tel.TelephoneID.GetValueOrDefault(-1);
                    result.ToTelephonRateID = tel.TelephonRateID;
                    result.CategoryID = tel.CategoryID;
                    result.CallType = tel.CallType;
                }

                // An unset call type (the enum default) becomes Unknown, so the comparisons
                // against Unknown in TariffCall treat it as absent.
                if (result.CallType == default(EnumCallType))
                {
                    result.CallType = EnumCallType.Unknown;
                }

                Tracer.Log(BillingStepsEnum.GetTelephoneRates, StepResultsEnum.Success);

                // Each field gets its own trace entry. Ids must be positive and categories above 1
                // to count as Success, so -1 for a telephone that was not found logs Error.
                Tracer.Log(BillingStepsEnum.GetFromTelephone, result.FromTelephoneID > 0 ? StepResultsEnum.Success : StepResultsEnum.Error, result.FromTelephoneID);
                Tracer.Log(BillingStepsEnum.GetFromRate, result.FromTelephonRateID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.FromTelephonRateID);
                Tracer.Log(BillingStepsEnum.GetToTelephone, result.ToTelephoneID > 0 ? StepResultsEnum.Success : StepResultsEnum.Error, result.ToTelephoneID);
                Tracer.Log(BillingStepsEnum.GetToRate, result.ToTelephonRateID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.ToTelephonRateID);
                Tracer.Log(BillingStepsEnum.GetCallTypeOfTelephone, result.CallType != EnumCallType.Unknown ? StepResultsEnum.Success : StepResultsEnum.Error, result.CallType);
                Tracer.Log(BillingStepsEnum.GetCategoryOfTelephone, result.CategoryID > 1 ? StepResultsEnum.Success : StepResultsEnum.Error, result.CategoryID);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetTelephoneRates, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Tries the telephone id from the cache first, which needs a provider. Next it searches
        /// with "0" put before either the raw number or its ToE164 form, as
        /// UserOriginalForLocalSearch chooses, and last it searches the ToE164 form alone. A found
        /// id is filled in from its rate settings; on the search path it is also written to both
        /// caches. A blank number logs Error and returns an empty result.
        /// </summary>
        private async Task<TelephoneResult> GetTelephone(ConstantSettings Settings, int? ProviderID, string Telephone, PBXData PBX)
        {
            var result = new TelephoneResult();

            try
            {
                if (!String.IsNullOrWhiteSpace(Telephone))
                {
                    result.TelephoneID = await GetTelephoneFromCache(Telephone, ProviderID);

                    // On a cache hit, rate settings fill in call type, category and rate id when
                    // they exist; when they are missing those fields keep their defaults. This
                    // path returns without a GetTelephoneCodeSettings entry.
                    if (result.TelephoneID != null)
                    {
                        var RateSettings = await DataAccessFactory.Instance().GetRateSettingsAsync(result.TelephoneID.Value, ProviderID);
                        if (RateSettings != null)
                        {
                            result.CallType = RateSettings.CallType;
                            result.CategoryID = RateSettings.CategoryID;
                            result.TelephonRateID = RateSettings.RateID;
                        }

                        return result;
                    }
                    else
                    {
                        var TelephoneToSearch = ToE164(Telephone, PBX);
                        // Example with country code "7" and regional code "12": number "1234567"
                        // converts to "7121234567". With UserOriginalForLocalSearch off, the first
                        // search is "07121234567"; with it on, the first search is "01234567".
                        var TelephoneToSearch_ = "0" + (Settings.UserOriginalForLocalSearch ? Telephone : TelephoneToSearch);

                        var telephoneRate = await DataAccessFactory.Instance().FindTelephoneAndRateAsync(TelephoneToSearch_, ProviderID);
                        if (telephoneRate.TelephoneID != null)
                        {
                            result.TelephoneID = telephoneRate.TelephoneID;
                            result.TelephonRateID = telephoneRate.RateID;
                        }
                        else
                        {
                            // The fallback result is taken whether it found anything or not. A
                            // null TelephoneID skips the rate lookup and the caching below.
                            var telephoneRate2 = await DataAccessFactory.Instance().FindTelephoneAndRateAsync(TelephoneToSearch, ProviderID);
                            result.TelephoneID = telephoneRate2.TelephoneID;
                            result.TelephonRateID = telephoneRate2.RateID;
                        }

                        if (result.TelephoneID != null)
                        {
                            var RateSettings = await DataAccessFactory.Instance().GetRateSettingsAsync(result.TelephoneID.Value, ProviderID);
                            if (RateSettings != null)
                            {
                                result.CallType = RateSettings.CallType;
                                result.CategoryID = RateSettings.CategoryID;
                                result.TelephonRateID = RateSettings.RateID;
                            }
                            else
                            {
                                result.CallType = EnumCallType.Unknown;
                                result.CategoryID = 1;
                            }

                            // Stored under the number as given, not its converted form, so
                            // GetTelephoneFromCache hits on the next call with the same raw number
                            // and provider.
                            await AddTelephoneToCache(Telephone, ProviderID, result.TelephoneID.Value);
                        }
                    }

                    Tracer.Log(BillingStepsEnum.GetTelephoneCodeSettings, StepResultsEnum.Success);
                    return result;
                }

                Tracer.Log(BillingStepsEnum.GetTelephoneCodeSettings, StepResultsEnum.Error);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetTelephoneCodeSettings, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Writes to the distributed cache when one exists and always to the data layer's store. A
        /// null provider skips both, because the key and the data call need it.
        /// </summary>
        private async Task AddTelephoneToCache(string Telephone, int? ProviderID, int TelephoneID)
        {
            if (ProviderID == null) return;

            try
            {
                if (HasInMemoryCache)
                {
                    await Cache.Set(String.Format(TELEPHONE_KEY, Telephone, ProviderID), TelephoneID, SHORT_STORE_TIME);
                }
                await DataAccessFactory.Instance().AddTelephoneToCacheAsync(Telephone, ProviderID.Value, TelephoneID);

                Tracer.Log(BillingStepsEnum.AddTelephoneToCache, StepResultsEnum.Success, Telephone);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.AddTelephoneToCache, StepResultsEnum.Exception, ex);
            }
        }

        /// <summary>
        /// Reads the distributed cache first, then the data layer's store, and copies only positive
        /// ids into the distributed cache. Returns the id when it is positive and null otherwise; a
        /// null provider returns null at once.
        /// </summary>
        private async Task<int?> GetTelephoneFromCache(string Telephone, int? ProviderID)
        {
            if (ProviderID == null) return null;

            try
            {
                int? id = null;

                if (HasInMemoryCache)
                {
                    id = await Cache.Get<int?>(String.Format(TELEPHONE_KEY, Telephone, ProviderID));
                }

                if (id == null)
                {
                    id = await DataAccessFactory.Instance().GetTelephoneFromCacheAsync(Telephone, ProviderID.Value);
                    if (id > 0 && this.HasInMemoryCache)
                    {
                        await Cache.Set(String.Format(TELEPHONE_KEY, Telephone, ProviderID), id, SHORT_STORE_TIME);
                    }
                }

                if (id.Value > 0)
                {
                    Tracer.Log(BillingStepsEnum.GetTelephoneFromCache, StepResultsEnum.Success, id.Value);

                    return id.Value;
                }
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetTelephoneFromCache, StepResultsEnum.Exception, ex);
            }

            return null;
        }

        /// <summary>
        /// Finds abonents, with their plans for the call date, according to PrevDirection. Internal
        /// calls look up both parties on this PBX, and incoming calls look up the called party.
        /// Transit calls use the virtual abonents set on both trunks. Outgoing calls look up the
        /// caller, and for the called side use the trunk's virtual abonent or else a lookup on the
        /// linked PBX. The call's AuthCode is passed to each GetAbonentAsync lookup.
        /// </summary>
        private async Task<AbonentResult> GetAbonents(ProviderAndCallTypeResult CallData, CallData Call, DestinationsData Destinations, PBXData PBX)
        {
            var result = new AbonentResult();

            try
            {
                if (CallData.PrevDirection == CallDirection.Internal)
                {
                    var from = await DataAccessFactory.Instance().GetAbonentAsync(PBX.ID, Destinations.Originator, Destinations.OriginatorAux, Call.CallDateTime, Call.AuthCode);
                    var to = await DataAccessFactory.Instance().GetAbonentAsync(PBX.ID, Destinations.Terminator, Destinations.TerminatorAux, Call.CallDateTime, Call.AuthCode);

                    result.FromAbonentID = from.ID;
                    result.FromAbonentPlanID = from.PlanID;
                    result.ToAbonentID = to.ID;
                    result.ToAbonentPlanID = to.PlanID;
                }
                else if (CallData.PrevDirection == CallDirection.Incoming)
                {
                    var to = await DataAccessFactory.Instance().GetAbonentAsync(PBX.ID, Destinations.Terminator, Destinations.TerminatorAux, Call.CallDateTime, Call.AuthCode);

                    result.ToAbonentID = to.ID;
                    result.ToAbonentPlanID = to.PlanID;

                    // The caller of an incoming call is resolved as an abonent only when a linked
                    // PBX exists. The lookup uses the CLID rather than the trunk originator and is
                    // made on the linked PBX's id.
                    if (CallData.LinkedPBXID > 0)
                    {
                        var from = await DataAccessFactory.Instance().GetAbonentAsync(CallData.LinkedPBXID.Value, Destinations.OriginalCLID, Destinations.OriginatorAux, Call.CallDateTime, Call.AuthCode);

                        result.FromAbonentID = from.ID;
                        result.FromAbonentPlanID = from.PlanID;
                    }
                }
                else if (CallData.PrevDirection == CallDirection.Transit)
                {
                    var from = await DataAccessFactory.Instance().GetLineSettingsAsync(PBX.ID, Destinations.Originator, true);
                    var to = await DataAccessFactory.Instance().GetLineSettingsAsync(PBX.ID, Destinations.Terminator, true);

                    // -1 marks a trunk without a virtual abonent, and plans are fetched only for
                    // positive ids.
                    result.FromAbonentID = from.VirtualAbonentID.GetValueOrDefault(-1);
                    result.ToAbonentID = to.VirtualAbonentID.GetValueOrDefault(-1);

                    if (result.FromAbonentID > 0) result.FromAbonentPlanID = await DataAccessFactory.Instance().GetAbonentPlanAsync(result.FromAbonentID, Call.CallDateTime);
                    if (result.ToAbonentID > 0) result.ToAbonentPlanID = await DataAccessFactory.Instance().GetAbonentPlanAsync(result.ToAbonentID, Call.CallDateTime);
                }
                else if (CallData.PrevDirection == CallDirection.Outgoing)
                {
                    var from = await DataAccessFactory.Instance().GetAbonentAsync(PBX.ID, Destinations.Originator, Destinations.OriginatorAux, Call.CallDateTime, Call.AuthCode);

                    result.FromAbonentID = from.ID;
                    result.FromAbonentPlanID = from.PlanID;

                    var to = await DataAccessFactory.Instance().GetLineSettingsAsync(PBX.ID, Destinations.Terminator, true);

                    // A virtual abonent on the terminating trunk takes precedence. Only without
                    // one is the linked PBX searched with the dialled number.
                    if (to.VirtualAbonentID > 0)
                    {
                        result.ToAbonentID = to.VirtualAbonentID.GetValueOrDefault(-1);
                        result.ToAbonentPlanID = await DataAccessFactory.Instance().GetAbonentPlanAsync(to.VirtualAbonentID.GetValueOrDefault(-1), Call.CallDateTime);
                    }
                    else
                    {
                        if (CallData.LinkedPBXID > 0)
                        {
                            var TerminatorData = await DataAccessFactory.Instance().GetAbonentAsync(CallData.LinkedPBXID.Value, Destinations.OriginalDialnumber, Destinations.TerminatorAux, Call.CallDateTime, Call.AuthCode);

                            result.ToAbonentID = TerminatorData.ID;
                            result.ToAbonentPlanID = TerminatorData.PlanID;
                        }
                    }
                }

                // Same thresholds as for telephones: abonent ids above 0 and plan ids above 1 log
                // Success.
                Tracer.Log(BillingStepsEnum.GetAbonents, StepResultsEnum.Success);

                Tracer.Log(BillingStepsEnum.GetFromAbonent, result.FromAbonentID > 0 ? StepResultsEnum.Success : StepResultsEnum.Error, result.FromAbonentID);
                Tracer.Log(BillingStepsEnum.GetFromAbonentPlan, result.FromAbonentPlanID > 1 ? StepResultsEnum.Success : StepResultsEnum.Error, result.FromAbonentPlanID);
                Tracer.Log(BillingStepsEnum.GetToAbonent, result.ToAbonentID > 0 ? StepResultsEnum.Success : StepResultsEnum.Error, result.ToAbonentID);
                Tracer.Log(BillingStepsEnum.GetToAbonentPlan, result.ToAbonentPlanID > 1 ? StepResultsEnum.Success : StepResultsEnum.Error, result.ToAbonentPlanID);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetAbonents, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Applies the data layer's prefix rules at the call time: the CLID is processed with true
        /// and the dial number with false. Final numbers and providers go into the result. The
        /// numbers are saved into Destinations only when the rule sets IsSave, and from there they
        /// reach UpdateCall. Blank numbers keep their originals and leave the providers null.
        /// </summary>
        private async Task<PrefixesResult> ProcessPrefixes(DestinationsData Destinations, CallData Call, PBXData PBX)
        {
            var result = new PrefixesResult
            {
                FinalCLID = Destinations.OriginalCLID,
                FinalDialnumber = Destinations.OriginalDialnumber
            };

            try
            {
                // Holds the last processed number for the trace, so the dial number's result wins
                // when both are present. It stays blank if neither number was processed.
                string Prefix = String.Empty;

                if (!String.IsNullOrWhiteSpace(Destinations.OriginalCLID))
                {
                    var CLIDData = await DataAccessFactory.Instance().ProcessPrefixesAsync(PBX, Call.CallDateTime, Destinations.OriginalCLID, true);

                    Prefix = CLIDData.NewTelephone;
                    result.IncomingProviderID = CLIDData.ProviderID;
                    result.FinalCLID = CLIDData.NewTelephone;

                    if (CLIDData.IsSave)
                    {
                        Destinations.OriginalCLID = CLIDData.NewTelephone;
                    }
                }

                if (!String.IsNullOrWhiteSpace(Destinations.OriginalDialnumber))
                {
                    var DialnumberData = await DataAccessFactory.Instance().ProcessPrefixesAsync(PBX, Call.CallDateTime, Destinations.OriginalDialnumber, false);

                    Prefix = DialnumberData.NewTelephone;
                    result.OutgoingProviderID = DialnumberData.ProviderID;
                    result.FinalDialnumber = DialnumberData.NewTelephone;

                    if (DialnumberData.IsSave)
                    {
                        Destinations.OriginalDialnumber = DialnumberData.NewTelephone;
                    }
                }

                Tracer.Log(BillingStepsEnum.GetPrefixSettings, String.IsNullOrWhiteSpace(Prefix) ? StepResultsEnum.Error : StepResultsEnum.Success, Prefix);
                Tracer.Log(BillingStepsEnum.GetPrimaryIncomingProviderFromPrefix, result.IncomingProviderID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.IncomingProviderID);
                Tracer.Log(BillingStepsEnum.GetPrimaryOutgoingProviderFromPrefix, result.OutgoingProviderID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.OutgoingProviderID);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetPrefixSettings, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Derives direction, call type, providers, linked PBX and access code from the trunk
        /// settings of the two parties. Along the way it rewrites Destinations: the CLID gets codes
        /// put in front and the dial number loses a matched access code. TariffCall calls it twice,
        /// the second time on a copy.
        /// </summary>
        private async Task<ProviderAndCallTypeResult> GetProviderAndCallType(ConstantSettings Settings, DestinationsData Destinations, PBXData PBX)
        {
            var result = new ProviderAndCallTypeResult();

            try
            {
                // Only CLIDs without a leading long-distance code or "+" are extended. Example
                // with LongDistanceCode "8" and InternationalCode "10": the 10-character CLID
                // "4951234567" becomes "84951234567" with AddZeroToCLID on, or "8104951234567"
                // with it off. A 9-character CLID is left alone when AddZeroToCLID is off, and so
                // is any shorter one.
                if (!String.IsNullOrWhiteSpace(Destinations.OriginalCLID) && !Destinations.OriginalCLID.StartsWith(PBX.LongDistanceCode) && !Destinations.OriginalCLID.StartsWith("+"))
                {
                    if ((Destinations.OriginalCLID.Length == 9 || Destinations.OriginalCLID.Length == 10) && Settings.AddZeroToCLID)
                    {
                        Destinations.OriginalCLID = PBX.LongDistanceCode + Destinations.OriginalCLID;
                    }
                    else if (Destinations.OriginalCLID.Length > 9)
                    {
                        Destinations.OriginalCLID = PBX.LongDistanceCode + PBX.InternationalCode + Destinations.OriginalCLID;
                    }
                }

                // A party counts as a trunk (outbound) endpoint when its identifier starts with
                // "L" or "G". The four combinations of the two flags pick the direction: neither
                // means Internal, terminator only means Outgoing, originator only means Incoming,
                // and both mean Transit.
                var IsOriginatorOut = IsOutbound(Destinations.Originator);
                var IsTerminatorOut = IsOutbound(Destinations.Terminator);

                // Keeps the call type configured on the last trunk read. When both parties are
                // trunks, the terminator's type wins.
                EnumCallType CallTypeTemp = EnumCallType.Unknown;

                // The originating trunk supplies the incoming providers and the linked PBX.
                if (IsOriginatorOut)
                {
                    var LineSet = await DataAccessFactory.Instance().GetLineSettingsAsync(PBX.ID, Destinations.Originator, false);

                    result.ProviderIncomingID = LineSet.ProviderID;
                    result.ProviderIncomingID2 = LineSet.ProviderID2;
                    CallTypeTemp = LineSet.CallType;
                    result.LinkedPBXID = LineSet.LinkedPBXID;
                }

                // The terminating trunk supplies the outgoing providers and overwrites the linked
                // PBX. Its access codes are stripped from the dial number before the call-type
                // tests below.
                if (IsTerminatorOut)
                {
                    var LineSet = await DataAccessFactory.Instance().GetLineSettingsAsync(PBX.ID, Destinations.Terminator, true);

                    result.ProviderOutgoingID = LineSet.ProviderID;
                    result.ProviderOutgoingID2 = LineSet.ProviderID2;
                    CallTypeTemp = LineSet.CallType;
                    result.LinkedPBXID = LineSet.LinkedPBXID;

                    var (FinalDialnumber, ac) = ProcessAccessCode(Destinations.OriginalDialnumber, LineSet.AccessCode);
                    Destinations.OriginalDialnumber = FinalDialnumber;
                    result.AccessCode = ac;
                }

                if (!IsOriginatorOut && !IsTerminatorOut)
                {
                    result.CallType = EnumCallType.Internal;
                    result.Direction = CallDirection.Internal;
                }

                if (!IsOriginatorOut && IsTerminatorOut)
                {
                    result.Direction = CallDirection.Outgoing;

                    // The outgoing type comes from the dial number, tested for international
                    // before national. Example with LongDistanceCode "8", InternationalCode "10",
                    // CountryCode "7": "810..." and "+1..." are International, "8495..." and
                    // "7495..." are National. "77..." fails the national test, and "+7..." fails
                    // both tests and ends as Local.
                    if (Destinations.OriginalDialnumber.StartsWith(PBX.LongDistanceCode + PBX.InternationalCode) ||
                       (Destinations.OriginalDialnumber.StartsWith("+") && !Destinations.OriginalDialnumber.StartsWith("+" + PBX.CountryCode)))
                    {
                        result.CallType = EnumCallType.International;
                    }
                    else if (Destinations.OriginalDialnumber.StartsWith(PBX.LongDistanceCode) ||
                       (Destinations.OriginalDialnumber.StartsWith(PBX.CountryCode) && !Destinations.OriginalDialnumber.StartsWith(PBX.CountryCode + PBX.CountryCode)))
                    {
                        result.CallType = EnumCallType.National;
                    }
                    else
                    {
                        result.CallType = EnumCallType.Local;
                    }
                }

                // When only the originator is a trunk, the terminating party is still looked up
                // for providers, linked PBX and access code. The incoming type is read from the
                // CLID with the same tests, and a null CLID gives Local.
                if (IsOriginatorOut && !IsTerminatorOut)
                {
                    var LineSet = await DataAccessFactory.Instance().GetLineSettingsAsync(PBX.ID, Destinations.Terminator, false);

                    result.ProviderOutgoingID = LineSet.ProviderID;
                    result.ProviderOutgoingID2 = LineSet.ProviderID2;
                    CallTypeTemp = LineSet.CallType;
                    result.LinkedPBXID = LineSet.LinkedPBXID;

                    var (FinalDialnumber, ac) = ProcessAccessCode(Destinations.OriginalDialnumber, LineSet.AccessCode);
                    Destinations.OriginalDialnumber = FinalDialnumber;
                    result.AccessCode = ac;

                    result.Direction = CallDirection.Incoming;

                    if (Destinations.OriginalCLID != null && (Destinations.OriginalCLID.StartsWith(PBX.LongDistanceCode + PBX.InternationalCode) ||
                       (Destinations.OriginalCLID.StartsWith("+") && !Destinations.OriginalCLID.StartsWith("+" + PBX.CountryCode))))
                    {
                        result.CallType = EnumCallType.International;
                    }
                    else if (Destinations.OriginalCLID != null && (Destinations.OriginalCLID.StartsWith(PBX.LongDistanceCode) ||
                       (Destinations.OriginalCLID.StartsWith(PBX.CountryCode) && !Destinations.OriginalCLID.StartsWith(PBX.CountryCode + PBX.CountryCode))))
                    {
                        result.CallType = EnumCallType.National;
                    }
                    else
                    {
                        result.CallType = EnumCallType.Local;
                    }
                }

                // Transit sets type and direction regardless of the numbers.
                if (IsOriginatorOut && IsTerminatorOut)
                {
                    result.CallType = EnumCallType.Transit;
                    result.Direction = CallDirection.Transit;
                }

                // PrevDirection keeps the direction from before the linked-PBX check below.
                // GetAbonents and GetTelephones branch on it, while rating uses Direction.
                result.PrevDirection = result.Direction;

                // On an incoming or outgoing call with a linked PBX, the external number is
                // checked against the linked PBX's numbering plan, and a match turns Direction
                // into Internal. Example: an outgoing call to "5551234" through a trunk linked to
                // PBX 4, whose plan holds that number, is rated as Internal while PrevDirection
                // stays Outgoing.
                if (result.LinkedPBXID > 0 && result.Direction != CallDirection.Transit && result.Direction != CallDirection.Internal)
                {
                    string NumberToSearch;

                    if (result.Direction == CallDirection.Incoming)
                    {
                        NumberToSearch = Destinations.OriginalCLID;
                    }
                    else if (result.Direction == CallDirection.Outgoing)
                    {
                        NumberToSearch = Destinations.OriginalDialnumber;
                    }
                    else if (IsOriginatorOut)
                    {
                        NumberToSearch = Destinations.Originator;
                    }
                    else
                    {
                        NumberToSearch = Destinations.Terminator;
                    }

                    if (await DataAccessFactory.Instance().InNumberingPlanAsync(result.LinkedPBXID.Value, NumberToSearch))
                    {
                        result.Direction = CallDirection.Internal;
                    }
                }
                else
                {
                    // Without a linked PBX, or on transit and internal calls, the trunk's
                    // configured call type is dropped and the number-based type stands.
                    CallTypeTemp = EnumCallType.Unknown;
                }

                // As a result, a configured trunk call type overrides only on incoming or outgoing
                // calls with a linked PBX.
                if (CallTypeTemp != EnumCallType.Unknown)
                {
                    result.CallType = CallTypeTemp;
                }

                Tracer.Log(BillingStepsEnum.GetTrunkSettings, StepResultsEnum.Success);
                Tracer.Log(BillingStepsEnum.GetPrimaryIncomingProviderFromTrunk, result.ProviderIncomingID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.ProviderIncomingID);
                Tracer.Log(BillingStepsEnum.GetSecondaryIncomingProviderFromTrunk, result.ProviderIncomingID2 != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.ProviderIncomingID2);
                Tracer.Log(BillingStepsEnum.GetPrimaryOutgoingProviderFromTrunk, result.ProviderOutgoingID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.ProviderOutgoingID);
                Tracer.Log(BillingStepsEnum.GetSecondaryOutgoingProviderFromTrunk, result.ProviderOutgoingID2 != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.ProviderOutgoingID2);
                Tracer.Log(BillingStepsEnum.GetCallTypeFromTrunk, result.CallType != EnumCallType.Unknown ? StepResultsEnum.Success : StepResultsEnum.Error, result.CallType);
                Tracer.Log(BillingStepsEnum.GetCallDirectionFromTrunk, StepResultsEnum.Success, result.Direction);
                Tracer.Log(BillingStepsEnum.GetAccessCodeFromTrunk, String.IsNullOrWhiteSpace(result.AccessCode) ? StepResultsEnum.Error : StepResultsEnum.Success, result.AccessCode);
                Tracer.Log(BillingStepsEnum.GetLinkedPBXFromTrunk, result.LinkedPBXID != null ? StepResultsEnum.Success : StepResultsEnum.Error, result.LinkedPBXID);
            }
            catch (Exception ex)
            {
                Tracer.Log(BillingStepsEnum.GetTrunkSettings, StepResultsEnum.Exception, ex);
            }

            return result;
        }

        /// <summary>
        /// Access codes are a ';'-separated list tried in order, and the first one that starts the
        /// number is removed and returned. Example: codes "9;90" with number "90123" give ("0123",
        /// "9") because "9" is tried first. No match, or blank input, returns the number unchanged
        /// with "".
        /// </summary>
        private (string, string) ProcessAccessCode(string Telephone, string AccessCodes)
        {
            if (!String.IsNullOrWhiteSpace(Telephone) && !String.IsNullOrWhiteSpace(AccessCodes))
            {
                var ACS = AccessCodes.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < ACS.Length; i++)
                {
                    if (Telephone.StartsWith(ACS[i]))
                    {
                        return (Telephone.Substring(ACS[i].Length), ACS[i]);
                    }
                }
            }
            return (Telephone, "");
        }

        /// <summary>
        /// A case-sensitive prefix test: "L12" and "G3" count as trunks, while "l12", blank and
        /// null do not.
        /// </summary>
        private bool IsOutbound(string Telephone)
        {
            if (!String.IsNullOrWhiteSpace(Telephone))
            {
                if (Telephone.StartsWith("L") || Telephone.StartsWith("G"))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Converts a number with the PBX codes. Example with LongDistanceCode "8",
        /// InternationalCode "10", CountryCode "7", RegionalCode "12": "+1555" gives "1555",
        /// "810441234" gives "441234", and "84951234" gives "74951234". "1234567" gives
        /// "7121234567", and "7123" is returned unchanged because it already starts with the
        /// country code. It expects a non-null number; GetTelephone calls it only after a blank
        /// check.
        /// </summary>
        private string ToE164(string Telephone, PBXData PBX)
        {
            if (Telephone.StartsWith("+"))
            {
                return Telephone.Substring(1);
            }
            else if (!String.IsNullOrWhiteSpace(PBX.LongDistanceCode))
            {
                if (Telephone.StartsWith(PBX.LongDistanceCode + PBX.InternationalCode))
                {
                    return Telephone.Substring((PBX.LongDistanceCode + PBX.InternationalCode).Length);
                }
                else if (Telephone.StartsWith(PBX.LongDistanceCode))
                {
                    return PBX.CountryCode + Telephone.Substring(PBX.LongDistanceCode.Length);
                }
            }

            if (!Telephone.StartsWith(PBX.CountryCode))
            {
                return PBX.CountryCode + PBX.RegionalCode + Telephone;
            }

            return Telephone;
        }
    }
}
