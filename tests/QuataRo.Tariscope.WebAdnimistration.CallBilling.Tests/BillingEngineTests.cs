/*
 * Runs BillingEngine.TarifCallAsync on call 1 against TestData, which serves as both the factory
 * and the data access by returning itself, answers each query with fixed values, and records the
 * numbers searched, the costs booked and the fields written. Each test changes a TestData field
 * before the run and then reads the UpdatedCallData handed to UpdateCallAsync. Tests that read
 * TraceData pass true as the engine's second argument, and the one passing false finds TraceData
 * empty.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;
using Xunit;

public class BillingEngineTests
{
    /// <summary>
    /// One PBX (country 7, long distance 8, international 10, region 495), subscriber 10 on
    /// extension 100, trunk L1 of provider 5, and number 74951234567 priced 1.20 per minute.
    /// </summary>
    private class TestData : IDataAccess, IDataAccessFactory
    {
        /// <summary>
        /// LockDate at MinValue means no month is locked; the locked-month test moves it past the
        /// call.
        /// </summary>
        public ConstantSettings Settings = new ConstantSettings { LockDate = DateTime.MinValue, Tariffication = 1, KernelName = "default" };
        /// <summary>
        /// The call lasts 61 seconds.
        /// </summary>
        public CallData Call = new CallData { ID = 1, PBXID = 1, RecType = RecordTypeEnum.Regular, CallDateTime = new DateTime(2024, 5, 10, 12, 0, 0), CallSeconds = 61 };
        /// <summary>
        /// The extension is the originator and trunk L1 the terminator, making an outgoing call;
        /// the dialled number is the long-distance code 8, region 495, then the number.
        /// </summary>
        public DestinationsData Destinations = new DestinationsData { CallID = 1, Originator = "100", Terminator = "L1", OriginalCLID = "100", OriginalDialnumber = "84951234567" };
        /// <summary>
        /// RateSettingsID 3 must match the RateID from FindTelephoneAndRateAsync, or
        /// GetRateFullSettingsAsync returns empty settings.
        /// </summary>
        public RateSettingsFullData Rate = new RateSettingsFullData { RateSettingsID = 3, RateValue = 1.20M, RoundToSeconds = 60, RoundCostTo = 2, RecDate = new DateTime(2024, 1, 1) };
        /// <summary>
        /// Stays null when the engine never calls UpdateCallAsync.
        /// </summary>
        public UpdatedCallData Updated;
        public List<string> Searched = new List<string>();
        public List<(int Account, int Usage, decimal Cost)> Booked = new List<(int, int, decimal)>();

        /// <summary>
        /// Returning itself lets the tests read what the engine recorded; Dispose does nothing, so
        /// nothing is lost when the engine disposes it.
        /// </summary>
        public IDataAccess Instance() => this;
        public void Dispose() { }

        public Task<ConstantSettings> GetConstantSettingsAsync() => Task.FromResult(Settings);
        public Task<PBXData> GetPBXDataAsync(int PBXID) => Task.FromResult(new PBXData { ID = PBXID, CountryCode = "7", LongDistanceCode = "8", InternationalCode = "10", RegionalCode = "495", InternalTarifID = 2 });
        public Task<CallData> GetCallDataAsync(long CallID) => Task.FromResult(Call);
        public Task<DestinationsData> GetDestinationsDataAsync(long CallID) => Task.FromResult(Destinations);
        public Task<LineSettings> GetLineSettingsAsync(int PBXID, string Line, bool IsOutgoing) => Task.FromResult(new LineSettings { ProviderID = 5 });
        public Task<PrefixesData> ProcessPrefixesAsync(PBXData PBX, DateTime CallDateTime, string Telephone, bool IsIncoming) => Task.FromResult(new PrefixesData { NewTelephone = Telephone });
        /// <summary>
        /// Only "100" is a subscriber (ID 10, plan 4); any other number gets an empty record.
        /// </summary>
        public Task<AbonentData> GetAbonentAsync(int PBXID, string Telephone, string AuxID, DateTime CallDateTime, string AuthCode) => Task.FromResult(Telephone == "100" ? new AbonentData { ID = 10, PlanID = 4 } : new AbonentData());
        /// <summary>
        /// The cache always misses, so each lookup goes to FindTelephoneAndRateAsync and its
        /// searches are recorded.
        /// </summary>
        public Task<int> GetTelephoneFromCacheAsync(string Telephone, int ProviderID) => Task.FromResult(0);
        public Task AddTelephoneToCacheAsync(string Telephone, int ProviderID, int TelephoneID) => Task.CompletedTask;
        public Task<TelephoneRateData> FindTelephoneAndRateAsync(string Telephone, int? ProviderID)
        {
            Searched.Add(Telephone);
            // Only the full national form 74951234567 has a telephone and rate; any other number
            // gets none.
            return Task.FromResult(Telephone == "74951234567" ? new TelephoneRateData { TelephoneID = 7, RateID = 3 } : new TelephoneRateData());
        }
        public Task<RateSettingsData> GetRateSettingsAsync(int TelephoneID, int? ProviderID) => Task.FromResult(new RateSettingsData { RateID = 3, CategoryID = 2, CallType = EnumCallType.National });
        public Task<int> GetAbonentCategoryAsync(int AbonentID, string Telephone) => Task.FromResult(0);
        /// <summary>
        /// This provider ID is what the outgoing test expects as ProviderID.
        /// </summary>
        public Task<int> GetCallProviderIDForRateSettingAsync(int RateSettingID) => Task.FromResult(5);
        public Task<int> GetDayTypeAsync(int CallProviderID, DateTime CallDateTime) => Task.FromResult(1);
        public Task<RateSettingsFullData> GetRateFullSettingsAsync(int AbonentPlanID, int RateSettingID, DateTime CallDateTime, int DayType) => Task.FromResult(RateSettingID == Rate.RateSettingsID ? Rate : new RateSettingsFullData());
        /// <summary>
        /// Internal calls always get the same Rate.
        /// </summary>
        public Task<RateSettingsFullData> GetRateFullSettingsForInternalAsync(int AbonentPlanID, int RateSettingID, DateTime CallDateTime, int DayType) => Task.FromResult(Rate);
        /// <summary>
        /// Conversion returns the value unchanged, so costs stay in rate units.
        /// </summary>
        public Task<decimal> ConvertToMainCurrency(DateTime CallDateTime, int CurrencyID, decimal Value) => Task.FromResult(Value);
        public Task AddCostToAccountAsync(int AccountHistoryID, int Usage, decimal Cost) { Booked.Add((AccountHistoryID, Usage, Cost)); return Task.CompletedTask; }
        public Task<int> GetDestinationIDAsync(string Telephone) => Task.FromResult(0);
        public Task UpdateCallAsync(UpdatedCallData UpdatedFields, DestinationsData Destinations) { Updated = UpdatedFields; return Task.CompletedTask; }

        public Task<AccountHistoryData> GetAccountHistoryRecordAsync(int AbonentID, string ServiceDescription, DateTime ServiceDate, int? DNID) => Task.FromResult(new AccountHistoryData());
        public Task RemoveCostAsync(int AbonentID, DateTime CallDateTime, decimal Cost, int CallSeconds, int? TarifSettingID, string DN, int PBXID) => Task.CompletedTask;
        public Task RemoveLimitingAsync(int PBXID, int AbonentID, int CategoryID, string Trunk, decimal Cost, int CallSeconds, int LimitingType) => Task.CompletedTask;
        public Task AddLimitingAsync(int PBXID, int AbonentID, int CategoryID, string Trunk, decimal Cost, int CallSeconds, int LimitingType) => Task.CompletedTask;
        public Task<bool> InNumberingPlanAsync(int PBXID, string Telephone) => Task.FromResult(false);
        public Task<int> GetAbonentPlanAsync(int AbonentID, DateTime CallDateTime) => Task.FromResult(0);
        public Task<decimal?> GetFactorForServiceAsync(int AbonentID, string ServiceName) => Task.FromResult<decimal?>(null);
        public Task<int> GetDNIDAsync(int AbonentID, string Telephone, DateTime CallDateTime, int PBXID) => Task.FromResult(0);
        // One stage: the first minute at half the rate, then the plain rate.
        public Task<StageSettingData> GetRateStageSettingAsync(int RateSettingID, long Usage) => Task.FromResult(Usage < 60 ? new StageSettingData { MaxAmount = 60, Factor = 0.5M } : new StageSettingData());
        public Task<int> GetProviderByCallProviderIDAsync(int CallProviderID) => Task.FromResult(0);
    }

    [Fact]
    public async Task OutgoingCall_IsRatedFromTheNumbersRateAndStored()
    {
        var data = new TestData();

        var result = await new BillingEngine(data, true).TarifCallAsync(1);

        Assert.True(result.IsSuccess);
        // 61 s rounds up to two whole minutes at 1.20 per minute.
        Assert.Equal(2.40M, data.Updated.Cost);
        Assert.Equal(1.20M, data.Updated.Tarif);
        Assert.Equal(CallDirection.Outgoing, data.Updated.Direction);
        Assert.Equal(EnumCallType.National, data.Updated.CallType);
        Assert.Equal(10, data.Updated.FromAbonentID);
        Assert.Equal(5, data.Updated.ProviderID);
        // Two searches in this order, with only the second matching: 74951234567 is the dialled
        // number with 8 dropped and country code 7 put in front.
        Assert.Equal(new[] { "074951234567", "74951234567" }, data.Searched);
        // Neither account updates nor accounts are on, so nothing is booked.
        Assert.Empty(data.Booked);
        Assert.Contains(result.TraceData, x => x.Step == BillingStepsEnum.PrimaryCallRate && x.Result == StepResultsEnum.Found);
    }

    [Fact]
    public async Task StagedRate_AddsTheLastStageToTheEarlierOnes()
    {
        // Same call as the first test, so the cost falls from 2.40 to 1.80 only because of the
        // stage factor.
        var data = new TestData();
        data.Rate.ExistStages = true;
        data.Rate.SingleCallStages = true;

        await new BillingEngine(data, true).TarifCallAsync(1);

        // 120 s: 60 s at half of 1.20 per minute, then 60 s at 1.20.
        Assert.Equal(1.80M, data.Updated.Cost);
    }

    [Fact]
    public async Task IncomingCallWithWithheldNumber_IsRatedAsIncoming()
    {
        var data = new TestData();
        // The trunk is now the originator and the extension the terminator, and there is no caller
        // ID, making an incoming call to subscriber 10.
        data.Destinations.Originator = "L1";
        data.Destinations.Terminator = "100";
        data.Destinations.OriginalCLID = null;
        data.Destinations.OriginalDialnumber = "100";

        var result = await new BillingEngine(data, true).TarifCallAsync(1);

        Assert.True(result.IsSuccess);
        Assert.Equal(CallDirection.Incoming, data.Updated.Direction);
        Assert.Equal(EnumCallType.Local, data.Updated.CallType);
        Assert.Equal(10, data.Updated.ToAbonentID);
    }

    [Fact]
    public async Task NationalNumberWithoutRate_GetsCallTypeFromTheTrunkPrefixes()
    {
        var data = new TestData();
        // This national number has no rate, so the cost stays 0 and the call type comes from the
        // leading long-distance code 8.
        data.Destinations.OriginalDialnumber = "84957654321";

        var result = await new BillingEngine(data, false).TarifCallAsync(1);

        Assert.True(result.IsSuccess);
        Assert.Equal(EnumCallType.National, data.Updated.CallType);
        Assert.Equal(0M, data.Updated.Cost);
        Assert.Empty(result.TraceData);
    }

    [Fact]
    public async Task InternationalNumber_IsTypedInternational()
    {
        var data = new TestData();
        // The number starts with long-distance code 8 and then international code 10.
        data.Destinations.OriginalDialnumber = "810441234567";

        await new BillingEngine(data, true).TarifCallAsync(1);

        Assert.Equal(EnumCallType.International, data.Updated.CallType);
    }

    [Fact]
    public async Task LockedMonth_RefusesTheCallWithoutUpdatingIt()
    {
        var data = new TestData();
        // A lock date after today covers the call's date, so the engine stops before
        // UpdateCallAsync and Updated stays null.
        data.Settings.LockDate = DateTime.Now.AddDays(1);

        var result = await new BillingEngine(data, true).TarifCallAsync(1);

        Assert.False(result.IsSuccess);
        Assert.Null(data.Updated);
        Assert.Contains(result.TraceData, x => x.Step == BillingStepsEnum.MonthLocked);
    }
}
