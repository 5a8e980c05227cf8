/*
 * Abstracts the asynchronous database work of billing: reading call, PBX, line, prefix, abonent,
 * telephone and rate data, and writing account costs, limits and call updates. Because it extends
 * IDisposable, whoever holds an instance is responsible for releasing it. DefaultKernel uses a
 * subset: it resolves a call provider and day type from a rate setting, loads full rate settings,
 * optionally a DN ID and an account history record, converts amounts to the main currency, fetches
 * stage settings by accumulated usage and adds the final cost to the account.
 */
using System;
using System.Threading.Tasks;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces
{
    public interface IDataAccess : IDisposable
    {

        /// <summary>
        /// DefaultKernel reads the returned record's ID and Usage, and passes DNID as null when the
        /// rate settings do not use DNs.
        /// </summary>
        Task<AccountHistoryData> GetAccountHistoryRecordAsync(int AbonentID, string ServiceDescription, DateTime ServiceDate, int? DNID);
        Task AddCostToAccountAsync(int AccountHistoryID, int Usage, decimal Cost);
        Task RemoveCostAsync(int AbonentID, DateTime CallDateTime, decimal Cost, int CallSeconds, int? TarifSettingID, string DN, int PBXID);
        Task RemoveLimitingAsync(int PBXID, int AbonentID, int CategoryID, String Trunk, decimal Cost, int CallSeconds, int LimitingType);
        Task AddLimitingAsync(int PBXID, int AbonentID, int CategoryID, String Trunk, decimal Cost, int CallSeconds, int LimitingType);
        Task<ConstantSettings> GetConstantSettingsAsync();
        Task<PBXData> GetPBXDataAsync(int PBXID);
        Task<CallData> GetCallDataAsync(long CallID);
        Task<DestinationsData> GetDestinationsDataAsync(long CallID);
        Task<LineSettings> GetLineSettingsAsync(int PBXID, string Line, bool IsOutgoing);
        Task UpdateCallAsync(UpdatedCallData UpdatedFields, DestinationsData Destinations);
        Task<bool> InNumberingPlanAsync(int PBXID, string Telephone);
        Task<PrefixesData> ProcessPrefixesAsync(PBXData PBX, DateTime CallDateTime, string Telephone, bool IsIncoming);

        Task<AbonentData> GetAbonentAsync(int PBXID, string Telephone, string AuxID, DateTime CallDateTime, string AuthCode);
        Task<int> GetAbonentPlanAsync(int AbonentID, DateTime CallDateTime);
        Task<int> GetAbonentCategoryAsync(int AbonentID, string Telephone);
        Task<int> GetTelephoneFromCacheAsync(String Telephone, int ProviderID);
        Task AddTelephoneToCacheAsync(String Telephone, int ProviderID, int TelephoneID);
        Task<RateSettingsData> GetRateSettingsAsync(int TelephoneID, int? ProviderID);
        /// <summary>
        /// DefaultKernel passes 1 as RateSettingID whenever its rate ID is null.
        /// </summary>
        Task<RateSettingsFullData> GetRateFullSettingsAsync(int AbonentPlanID, int RateSettingID, DateTime CallDateTime, int DayType);
        Task<RateSettingsFullData> GetRateFullSettingsForInternalAsync(int AbonentPlanID, int RateSettingID, DateTime CallDateTime, int DayType);
        Task<TelephoneRateData> FindTelephoneAndRateAsync(string Telephone, int? ProviderID);
        Task<decimal?> GetFactorForServiceAsync(int AbonentID, String ServiceName);
        Task<int> GetDestinationIDAsync(String Telephone);
        Task<int> GetCallProviderIDForRateSettingAsync(int RateSettingID);
        Task<int> GetDayTypeAsync(int CallProviderID, DateTime CallDateTime);
        Task<int> GetDNIDAsync(int AbonentID, String Telephone, DateTime CallDateTime, int PBXID);
        Task<decimal> ConvertToMainCurrency(DateTime CallDateTime, int CurrencyID, decimal Value);
        /// <summary>
        /// Usage is the seconds already counted; DefaultKernel reads MaxAmount, where null marks
        /// the open-ended stage, and Factor from the result.
        /// </summary>
        Task<StageSettingData> GetRateStageSettingAsync(int RateSettingID, long Usage);
        Task<int> GetProviderByCallProviderIDAsync(int CallProviderID);



    }
}
