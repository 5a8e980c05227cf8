using System;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums
{
    /// <summary>
    /// Tarifying stages
    /// </summary>
    public enum BillingStepsEnum
    {
        /// <summary>
        /// Get constant tarification settings
        /// </summary>
        LoadConstantSettings = 0,

        /// <summary>
        /// Load call data
        /// </summary>
        LoadCallData,

        /// <summary>
        /// Load primary and secondary destinations to which the call has been forwarded
        /// </summary>
        LoadCallDestinations,

        /// <summary>
        /// Get PBX settings
        /// </summary>
        LoadPBXSettings,

        /// <summary>
        /// Update the call with destinations and other fields which were loaded from the database
        /// </summary>
        UpdateCall,

        /// <summary>
        /// Get trunk settings
        /// </summary>
        GetTrunkSettings,

        /// <summary>
        /// Determine primary provider if an incomint call
        /// </summary>
        GetPrimaryIncomingProviderFromTrunk,

        /// <summary>
        /// Determine secondary provider if an incomint call
        /// </summary>
        GetSecondaryIncomingProviderFromTrunk,

        /// <summary>
        /// Determine primary provider if an out going call
        /// </summary>
        GetPrimaryOutgoingProviderFromTrunk,

        /// <summary>
        /// Determine secondary provider if an out going call
        /// </summary>
        GetSecondaryOutgoingProviderFromTrunk,

        /// <summary>
        /// Access code defined
        /// </summary>
        GetAccessCodeFromTrunk,

        /// <summary>
        /// Linked PBX defined
        /// </summary>
        GetLinkedPBXFromTrunk,

        /// <summary>
        /// Topology
        /// </summary>
        GetCallTypeFromTrunk,

        /// <summary>
        /// Direction
        /// </summary>
        GetCallDirectionFromTrunk,

        /// <summary>
        /// Get prefix settings for current call phase
        /// </summary>
        GetPrefixSettings,

        /// <summary>
        /// Determine primary incoming provider from prefix if an incomint call
        /// </summary>
        GetPrimaryIncomingProviderFromPrefix,

        /// <summary>
        /// Determine primary outgoing provider from prefix if an outgoing call
        /// </summary>
        GetPrimaryOutgoingProviderFromPrefix,

        /// <summary>
        /// Find local and international country codes
        /// </summary>
        CountryCode,

        /// <summary>
        /// month locking
        /// </summary>
        MonthLocked,

        /// <summary>
        /// load billing information about the Abonents
        /// </summary>
        GetAbonents,

        /// <summary>
        /// load billing information about the FromAbonent
        /// </summary>
        GetFromAbonent,

        /// <summary>
        /// determine FromAbonent plan settings
        /// </summary>
        GetFromAbonentPlan,

        /// <summary>
        /// load billing information about the ToAbonent
        /// </summary>
        GetToAbonent,

        /// <summary>
        /// determine ToAbonent plan settings
        /// </summary>
        GetToAbonentPlan,

        /// <summary>
        /// wether rates for the telephones are defined
        /// </summary>
        GetTelephoneRates,

        /// <summary>
        /// load billing information about the number which originated the call
        /// </summary>
        GetFromTelephone,

        /// <summary>
        /// load billing information about the number which terminated the call
        /// </summary>
        GetToTelephone,

        /// <summary>
        /// determine rate settings which originated the call
        /// </summary>
        GetFromRate,

        /// <summary>
        /// determine rate settings which terminated the call
        /// </summary>
        GetToRate,

        /// <summary>
        /// if originator can use this telephone type
        /// </summary>
        GetCallTypeOfTelephone,

        /// <summary>
        /// /if terminator can use this telephone type
        /// </summary>
        GetCategoryOfTelephone,

        /// <summary>
        /// if originator can use this telephone type
        /// </summary>
        GetCategoryOfAbonent,

        /// <summary>
        /// Operation for searching phones in packed memory. 
        /// It first verifies the packed memory and after that looks up the telephone
        /// </summary>
        GetTelephoneFromCache,

        /// <summary>
        /// Add a telephone to cache
        /// </summary>
        AddTelephoneToCache,

        /// <summary>
        /// Get telephone settings from packed BLOB
        /// </summary>
        GetTelephoneCodeSettings,

        /// <summary>
        /// Create a billing instance marked with CallDirection, CallType and ProviderType
        /// </summary>
        LoadBillingKernel,

        /// <summary>
        /// Rate primary incoming or outgoing call
        /// </summary>
        PrimaryCallRate,

        /// <summary>
        /// Rate secondary incoming or outgoing call
        /// </summary>
        SecondaryCallRate,

        /// <summary>
        ///Update abonent debits if needed
        /// </summary>
        UpdateAbonentDebits,

        /// <summary>
        /// If imported call, we need to remove the cost and add call to unbilled
        /// </summary>
        RemovePreviousCost,

        /// <summary>
        /// Rate settings are missing or dated after the call.
        /// </summary>
        TelephoneRateDate,

        /// <summary>
        /// The rate value is zero or below.
        /// </summary>
        TelephoneRateValue,

        BeginLoadPrimaryTelephones,

        BeginLoadSecondaryTelephones,
        // Steps the human trace table (019 Views_CallTracing_TracingTable) reads.
        NumberDialedLengthCheck,
        NumberDialedLengthCheckExtended,
        CallDetectPBXIdByCalledNumber,
        CallTypeDetect,
        CallDirectionDetect,
        DetectProviderTestA,
        DetectProviderTestB,
        DetectProviderTrunkA,
        DetectProviderTrunkB,
        AccessCodeProcessingStep,
        LinkedPBXFound,
        CheckPrefixes,
        CheckProviderFromNumberOriginate,
        CheckProviderFromNumberDestination,
        CheckAbonentFromNumberOriginate,
        CheckAbonentFromNumberDestination,
        OriginateRatePlanDetection,
        DestinationRatePlanDetection,
        CodeDetectProcessA,
        OriginatePhoneNumberResolveRate,
        CodeDetectProcessB,
        DestinationPhoneNumberResolveRate,
        OverrideCallType,
        OverrideCallCategory,
        OverrideCallCategoryAbonent,
        PrimaryTariffcationEnd,
        SecondaryTariffcationEnd,


    }

    /// <summary>
    /// Tarifying stage results
    /// </summary>
    public enum StepResultsEnum
    {

        /// <summary>
        /// The numeric values are set explicitly, which keeps each result's number fixed if members
        /// are reordered.
        /// </summary>
        Exception = 0,

        Success = 1,

        Found = 2,

        NotFound = 3,

        Error = 4,

        Disabled = 5,

        ProviderDisabled = 6,

        TracerRecordOnly = 7,

    }
}
