namespace QuataRo.Tariscope.WebAdministration.Resources {
    using System;
    
    
    public partial class Resource {
        
        public static string ProviderRatesCleanButtonNo {
            get {
                return ResourceManager.GetString("ProviderRatesCleanButtonNo", resourceCulture);
            }
        }
        
        public static string ProviderRatesCleanDates {
            get {
                return ResourceManager.GetString("ProviderRatesCleanDates", resourceCulture);
            }
        }
        
        public static string ProviderRatesCleanMsg {
            get {
                return ResourceManager.GetString("ProviderRatesCleanMsg", resourceCulture);
            }
        }
        
        public static string ProviderRatesCleanTitle {
            get {
                return ResourceManager.GetString("ProviderRatesCleanTitle", resourceCulture);
            }
        }
        
        public static string ProviderRatesCopyFromPlane {
            get {
                return ResourceManager.GetString("ProviderRatesCopyFromPlane", resourceCulture);
            }
        }
        
        public static string ProviderRatesDeleteAll {
            get {
                return ResourceManager.GetString("ProviderRatesDeleteAll", resourceCulture);
            }
        }
        
        public static string ProviderRatesDeleteCurrent {
            get {
                return ResourceManager.GetString("ProviderRatesDeleteCurrent", resourceCulture);
            }
        }
        
        public static string ProviderRatesDeleteMsg {
            get {
                return ResourceManager.GetString("ProviderRatesDeleteMsg", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditAccountEvery {
            get {
                return ResourceManager.GetString("ProviderRatesEditAccountEvery", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditAccountEveryPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditAccountEveryPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditAccountingDNs {
            get {
                return ResourceManager.GetString("ProviderRatesEditAccountingDNs", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditConCost {
            get {
                return ResourceManager.GetString("ProviderRatesEditConCost", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditConCostElse {
            get {
                return ResourceManager.GetString("ProviderRatesEditConCostElse", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditConCostLessThen {
            get {
                return ResourceManager.GetString("ProviderRatesEditConCostLessThen", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditConCostLessThenPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditConCostLessThenPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditConFee {
            get {
                return ResourceManager.GetString("ProviderRatesEditConFee", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditConFeePlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditConFeePlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditDeleteItemsMsg {
            get {
                return ResourceManager.GetString("ProviderRatesEditDeleteItemsMsg", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditEnableAccounting {
            get {
                return ResourceManager.GetString("ProviderRatesEditEnableAccounting", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditFreeSeconds {
            get {
                return ResourceManager.GetString("ProviderRatesEditFreeSeconds", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditFreeSecondsPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditFreeSecondsPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditMinDur {
            get {
                return ResourceManager.GetString("ProviderRatesEditMinDur", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditMinDurPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditMinDurPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditMinRoundCost {
            get {
                return ResourceManager.GetString("ProviderRatesEditMinRoundCost", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditMinRoundCostPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditMinRoundCostPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditQuanDep {
            get {
                return ResourceManager.GetString("ProviderRatesEditQuanDep", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditQuanDepMsg {
            get {
                return ResourceManager.GetString("ProviderRatesEditQuanDepMsg", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditQuanSingleCall {
            get {
                return ResourceManager.GetString("ProviderRatesEditQuanSingleCall", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditRoundCustom {
            get {
                return ResourceManager.GetString("ProviderRatesEditRoundCustom", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditRoundDown {
            get {
                return ResourceManager.GetString("ProviderRatesEditRoundDown", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditRoundingPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditRoundingPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditRoundToMinute {
            get {
                return ResourceManager.GetString("ProviderRatesEditRoundToMinute", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditRoundToSecunde {
            get {
                return ResourceManager.GetString("ProviderRatesEditRoundToSecunde", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditStageTitleEdit {
            get {
                return ResourceManager.GetString("ProviderRatesEditStageTitleEdit", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditStageTitleNew {
            get {
                return ResourceManager.GetString("ProviderRatesEditStageTitleNew", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditSubSeconds {
            get {
                return ResourceManager.GetString("ProviderRatesEditSubSeconds", resourceCulture);
            }
        }
        
        public static string ProviderRatesEditSubSecondsPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesEditSubSecondsPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesFrom {
            get {
                return ResourceManager.GetString("ProviderRatesFrom", resourceCulture);
            }
        }
        
        public static string ProviderRatesMultiBtn {
            get {
                return ResourceManager.GetString("ProviderRatesMultiBtn", resourceCulture);
            }
        }
        
        public static string ProviderRatesMultiEditTitle {
            get {
                return ResourceManager.GetString("ProviderRatesMultiEditTitle", resourceCulture);
            }
        }
        
        public static string ProviderRatesMultiFactor {
            get {
                return ResourceManager.GetString("ProviderRatesMultiFactor", resourceCulture);
            }
        }
        
        public static string ProviderRatesMultiFactorPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesMultiFactorPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesMultiply {
            get {
                return ResourceManager.GetString("ProviderRatesMultiply", resourceCulture);
            }
        }
        
        public static string ProviderRatesMultiTitle {
            get {
                return ResourceManager.GetString("ProviderRatesMultiTitle", resourceCulture);
            }
        }
        
        public static string ProviderRatesName {
            get {
                return ResourceManager.GetString("ProviderRatesName", resourceCulture);
            }
        }
        
        public static string ProviderRatesNamePlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesNamePlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesNew {
            get {
                return ResourceManager.GetString("ProviderRatesNew", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetCopyFromAvaliable {
            get {
                return ResourceManager.GetString("ProviderRatesSetCopyFromAvaliable", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetCopyFromPlaneTitle {
            get {
                return ResourceManager.GetString("ProviderRatesSetCopyFromPlaneTitle", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetMultiEditMsg {
            get {
                return ResourceManager.GetString("ProviderRatesSetMultiEditMsg", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetProvider {
            get {
                return ResourceManager.GetString("ProviderRatesSetProvider", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetProviderAvaliable {
            get {
                return ResourceManager.GetString("ProviderRatesSetProviderAvaliable", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetProviderClear {
            get {
                return ResourceManager.GetString("ProviderRatesSetProviderClear", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetProviderSet {
            get {
                return ResourceManager.GetString("ProviderRatesSetProviderSet", resourceCulture);
            }
        }
        
        public static string ProviderRatesSetProviderTitle {
            get {
                return ResourceManager.GetString("ProviderRatesSetProviderTitle", resourceCulture);
            }
        }
        
        public static string ProviderRatesShowAll {
            get {
                return ResourceManager.GetString("ProviderRatesShowAll", resourceCulture);
            }
        }
        
        public static string ProviderRatesTabAcc {
            get {
                return ResourceManager.GetString("ProviderRatesTabAcc", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableAnyDay {
            get {
                return ResourceManager.GetString("ProviderRatesTableAnyDay", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableCText {
            get {
                return ResourceManager.GetString("ProviderRatesTableCText", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableCurName {
            get {
                return ResourceManager.GetString("ProviderRatesTableCurName", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableDayType {
            get {
                return ResourceManager.GetString("ProviderRatesTableDayType", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableDescription {
            get {
                return ResourceManager.GetString("ProviderRatesTableDescription", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableFactor {
            get {
                return ResourceManager.GetString("ProviderRatesTableFactor", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableFactorPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableFactorPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableFrom {
            get {
                return ResourceManager.GetString("ProviderRatesTableFrom", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableFromPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableFromPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableMinCallCost {
            get {
                return ResourceManager.GetString("ProviderRatesTableMinCallCost", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableMinCallCostPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableMinCallCostPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableModifiers {
            get {
                return ResourceManager.GetString("ProviderRatesTableModifiers", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableModifiersPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableModifiersPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTablePlane {
            get {
                return ResourceManager.GetString("ProviderRatesTablePlane", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableProviderID {
            get {
                return ResourceManager.GetString("ProviderRatesTableProviderID", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableRate {
            get {
                return ResourceManager.GetString("ProviderRatesTableRate", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableRateDate {
            get {
                return ResourceManager.GetString("ProviderRatesTableRateDate", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableRatePlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableRatePlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableRounding {
            get {
                return ResourceManager.GetString("ProviderRatesTableRounding", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableRoundingCost {
            get {
                return ResourceManager.GetString("ProviderRatesTableRoundingCost", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableStageFactor {
            get {
                return ResourceManager.GetString("ProviderRatesTableStageFactor", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableStageFactorPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableStageFactorPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableStageQuantity {
            get {
                return ResourceManager.GetString("ProviderRatesTableStageQuantity", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableStageQuantityPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableStageQuantityPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableTo {
            get {
                return ResourceManager.GetString("ProviderRatesTableTo", resourceCulture);
            }
        }
        
        public static string ProviderRatesTableToPlaceholder {
            get {
                return ResourceManager.GetString("ProviderRatesTableToPlaceholder", resourceCulture);
            }
        }
        
        public static string ProviderRatesTabMod {
            get {
                return ResourceManager.GetString("ProviderRatesTabMod", resourceCulture);
            }
        }
        
        public static string ProviderRatesTabRate {
            get {
                return ResourceManager.GetString("ProviderRatesTabRate", resourceCulture);
            }
        }
        
        public static string ProvidersAndRates {
            get {
                return ResourceManager.GetString("ProvidersAndRates", resourceCulture);
            }
        }
        
        public static string ProvidersDetalizationVewSaveError {
            get {
                return ResourceManager.GetString("ProvidersDetalizationVewSaveError", resourceCulture);
            }
        }
        
        public static string ProvidersForImport {
            get {
                return ResourceManager.GetString("ProvidersForImport", resourceCulture);
            }
        }
        
        public static string ProvidersManagement {
            get {
                return ResourceManager.GetString("ProvidersManagement", resourceCulture);
            }
        }
        
        public static string ProvidersTitle {
            get {
                return ResourceManager.GetString("ProvidersTitle", resourceCulture);
            }
        }
        
        public static string ProviderTotal {
            get {
                return ResourceManager.GetString("ProviderTotal", resourceCulture);
            }
        }
        
        public static string PWAAdvice {
            get {
                return ResourceManager.GetString("PWAAdvice", resourceCulture);
            }
        }
        
        public static string PWAMessage1 {
            get {
                return ResourceManager.GetString("PWAMessage1", resourceCulture);
            }
        }
        
        public static string PWAMessage2 {
            get {
                return ResourceManager.GetString("PWAMessage2", resourceCulture);
            }
        }
        
        public static string PWAMessage3 {
            get {
                return ResourceManager.GetString("PWAMessage3", resourceCulture);
            }
        }
        
        public static string PWATitle {
            get {
                return ResourceManager.GetString("PWATitle", resourceCulture);
            }
        }
        
        public static string Quantity {
            get {
                return ResourceManager.GetString("Quantity", resourceCulture);
            }
        }
        
        public static string QueryCompleted {
            get {
                return ResourceManager.GetString("QueryCompleted", resourceCulture);
            }
        }
        
        public static string RAM {
            get {
                return ResourceManager.GetString("RAM", resourceCulture);
            }
        }
        
        public static string RandomColorsForChart {
            get {
                return ResourceManager.GetString("RandomColorsForChart", resourceCulture);
            }
        }
        
        public static string Range {
            get {
                return ResourceManager.GetString("Range", resourceCulture);
            }
        }
        
        public static string RangeDN {
            get {
                return ResourceManager.GetString("RangeDN", resourceCulture);
            }
        }
        
        public static string RangeOfDays {
            get {
                return ResourceManager.GetString("RangeOfDays", resourceCulture);
            }
        }
        
        public static string RateChangeHistory {
            get {
                return ResourceManager.GetString("RateChangeHistory", resourceCulture);
            }
        }
        
        public static string RateChangePaidDescription {
            get {
                return ResourceManager.GetString("RateChangePaidDescription", resourceCulture);
            }
        }
        
        public static string RateDateFrom {
            get {
                return ResourceManager.GetString("RateDateFrom", resourceCulture);
            }
        }
        
        public static string RateDirection {
            get {
                return ResourceManager.GetString("RateDirection", resourceCulture);
            }
        }
        
        public static string RateIs {
            get {
                return ResourceManager.GetString("RateIs", resourceCulture);
            }
        }
        
        public static string RateName {
            get {
                return ResourceManager.GetString("RateName", resourceCulture);
            }
        }
        
        public static string RateName2 {
            get {
                return ResourceManager.GetString("RateName2", resourceCulture);
            }
        }
        
        public static string RatePlan {
            get {
                return ResourceManager.GetString("RatePlan", resourceCulture);
            }
        }
        
        public static string RatePlaneID {
            get {
                return ResourceManager.GetString("RatePlaneID", resourceCulture);
            }
        }
        
        public static string RatePlanes {
            get {
                return ResourceManager.GetString("RatePlanes", resourceCulture);
            }
        }
        
        public static string RatePlanesDeleteMsg {
            get {
                return ResourceManager.GetString("RatePlanesDeleteMsg", resourceCulture);
            }
        }
        
        public static string RatePlanesNew {
            get {
                return ResourceManager.GetString("RatePlanesNew", resourceCulture);
            }
        }
        
        public static string RatePlanesPlaceholderAttribute {
            get {
                return ResourceManager.GetString("RatePlanesPlaceholderAttribute", resourceCulture);
            }
        }
        
        public static string RatePlanesTableFrom {
            get {
                return ResourceManager.GetString("RatePlanesTableFrom", resourceCulture);
            }
        }
        
        public static string RatePlanesTablePlaceholderQuantity {
            get {
                return ResourceManager.GetString("RatePlanesTablePlaceholderQuantity", resourceCulture);
            }
        }
        
        public static string RatePlanesTableQuantity {
            get {
                return ResourceManager.GetString("RatePlanesTableQuantity", resourceCulture);
            }
        }
        
        public static string RatePlanesTableServicesAttr {
            get {
                return ResourceManager.GetString("RatePlanesTableServicesAttr", resourceCulture);
            }
        }
        
        public static string RatePlanesTableServicesIncluded {
            get {
                return ResourceManager.GetString("RatePlanesTableServicesIncluded", resourceCulture);
            }
        }
        
        public static string RatePlanesTableTo {
            get {
                return ResourceManager.GetString("RatePlanesTableTo", resourceCulture);
            }
        }
        
        public static string RatePlanesTableUsageCount {
            get {
                return ResourceManager.GetString("RatePlanesTableUsageCount", resourceCulture);
            }
        }
        
        public static string RatePlanesUpdate {
            get {
                return ResourceManager.GetString("RatePlanesUpdate", resourceCulture);
            }
        }
        
        public static string RatePlanIs {
            get {
                return ResourceManager.GetString("RatePlanIs", resourceCulture);
            }
        }
        
        public static string RatePlanToReplace {
            get {
                return ResourceManager.GetString("RatePlanToReplace", resourceCulture);
            }
        }
        
        public static string RatePlanUpdatedInfo {
            get {
                return ResourceManager.GetString("RatePlanUpdatedInfo", resourceCulture);
            }
        }
        
        public static string RatePlanUpdating {
            get {
                return ResourceManager.GetString("RatePlanUpdating", resourceCulture);
            }
        }
        
        public static string RateZero {
            get {
                return ResourceManager.GetString("RateZero", resourceCulture);
            }
        }
        
        public static string RateZeroPart1 {
            get {
                return ResourceManager.GetString("RateZeroPart1", resourceCulture);
            }
        }
        
        public static string RateZeroPart2 {
            get {
                return ResourceManager.GetString("RateZeroPart2", resourceCulture);
            }
        }
        
        public static string Rating {
            get {
                return ResourceManager.GetString("Rating", resourceCulture);
            }
        }
        
        public static string RatingType {
            get {
                return ResourceManager.GetString("RatingType", resourceCulture);
            }
        }
        
        public static string RatingType_Main {
            get {
                return ResourceManager.GetString("RatingType_Main", resourceCulture);
            }
        }
        
        public static string RatingType_MainSec {
            get {
                return ResourceManager.GetString("RatingType_MainSec", resourceCulture);
            }
        }
        
        public static string RatingType_No {
            get {
                return ResourceManager.GetString("RatingType_No", resourceCulture);
            }
        }
        
        public static string RawData {
            get {
                return ResourceManager.GetString("RawData", resourceCulture);
            }
        }
        
        public static string RealInterval {
            get {
                return ResourceManager.GetString("RealInterval", resourceCulture);
            }
        }
        
        public static string RealTimeEventSettings {
            get {
                return ResourceManager.GetString("RealTimeEventSettings", resourceCulture);
            }
        }
        
        public static string RecAdded {
            get {
                return ResourceManager.GetString("RecAdded", resourceCulture);
            }
        }
        
        public static string RecalculatePredictedCharges {
            get {
                return ResourceManager.GetString("RecalculatePredictedCharges", resourceCulture);
            }
        }
        
        public static string RecalculatePredictedChargesError {
            get {
                return ResourceManager.GetString("RecalculatePredictedChargesError", resourceCulture);
            }
        }
        
        public static string RecalculatePredictedChargesMsg {
            get {
                return ResourceManager.GetString("RecalculatePredictedChargesMsg", resourceCulture);
            }
        }
        
        public static string RecalculatePredictedChargesSuccess {
            get {
                return ResourceManager.GetString("RecalculatePredictedChargesSuccess", resourceCulture);
            }
        }
        
        public static string RecDate {
            get {
                return ResourceManager.GetString("RecDate", resourceCulture);
            }
        }
        
        public static string RecentCallsDeviation {
            get {
                return ResourceManager.GetString("RecentCallsDeviation", resourceCulture);
            }
        }
        
        public static string RechargeAllCautionMsg {
            get {
                return ResourceManager.GetString("RechargeAllCautionMsg", resourceCulture);
            }
        }
        
        public static string RechargeCompleted {
            get {
                return ResourceManager.GetString("RechargeCompleted", resourceCulture);
            }
        }
        
        public static string RechargeMonth {
            get {
                return ResourceManager.GetString("RechargeMonth", resourceCulture);
            }
        }
        
        public static string RechargeMonthTitle {
            get {
                return ResourceManager.GetString("RechargeMonthTitle", resourceCulture);
            }
        }
        
        public static string ReChargeMonthTitle2 {
            get {
                return ResourceManager.GetString("ReChargeMonthTitle2", resourceCulture);
            }
        }
        
        public static string RechargeTaxes {
            get {
                return ResourceManager.GetString("RechargeTaxes", resourceCulture);
            }
        }
        
        public static string Recharging {
            get {
                return ResourceManager.GetString("Recharging", resourceCulture);
            }
        }
        
        public static string RechargingCompleted {
            get {
                return ResourceManager.GetString("RechargingCompleted", resourceCulture);
            }
        }
        
        public static string Record {
            get {
                return ResourceManager.GetString("Record", resourceCulture);
            }
        }
        
        public static string RecordTypeACD {
            get {
                return ResourceManager.GetString("RecordTypeACD", resourceCulture);
            }
        }
        
        public static string RecordTypeACDConference {
            get {
                return ResourceManager.GetString("RecordTypeACDConference", resourceCulture);
            }
        }
        
        public static string RecordTypeACDTransfer {
            get {
                return ResourceManager.GetString("RecordTypeACDTransfer", resourceCulture);
            }
        }
        
        public static string RecordTypeConference {
            get {
                return ResourceManager.GetString("RecordTypeConference", resourceCulture);
            }
        }
        
        public static string RecordTypeImported {
            get {
                return ResourceManager.GetString("RecordTypeImported", resourceCulture);
            }
        }
        
        public static string RecordTypeNotAnswered {
            get {
                return ResourceManager.GetString("RecordTypeNotAnswered", resourceCulture);
            }
        }
        
        public static string RecordTypeRealtime {
            get {
                return ResourceManager.GetString("RecordTypeRealtime", resourceCulture);
            }
        }
        
        public static string RecordTypeRegular {
            get {
                return ResourceManager.GetString("RecordTypeRegular", resourceCulture);
            }
        }
        
        public static string RecordTypeTextMesage {
            get {
                return ResourceManager.GetString("RecordTypeTextMesage", resourceCulture);
            }
        }
        
        public static string RecordTypeTransfer {
            get {
                return ResourceManager.GetString("RecordTypeTransfer", resourceCulture);
            }
        }
        
        public static string RecordTypeUnknown {
            get {
                return ResourceManager.GetString("RecordTypeUnknown", resourceCulture);
            }
        }
        
        public static string RecordTypeVoIP {
            get {
                return ResourceManager.GetString("RecordTypeVoIP", resourceCulture);
            }
        }
        
        public static string Refresh {
            get {
                return ResourceManager.GetString("Refresh", resourceCulture);
            }
        }
        
        public static string RefreshAllWidgets {
            get {
                return ResourceManager.GetString("RefreshAllWidgets", resourceCulture);
            }
        }
        
        public static string RefreshCachedObservers {
            get {
                return ResourceManager.GetString("RefreshCachedObservers", resourceCulture);
            }
        }
        
        public static string RefreshCachedObserversMessage {
            get {
                return ResourceManager.GetString("RefreshCachedObserversMessage", resourceCulture);
            }
        }
        
        public static string RefreshSM {
            get {
                return ResourceManager.GetString("RefreshSM", resourceCulture);
            }
        }
        
        public static string Register {
            get {
                return ResourceManager.GetString("Register", resourceCulture);
            }
        }
        
        public static string RegisterAsANewUser {
            get {
                return ResourceManager.GetString("RegisterAsANewUser", resourceCulture);
            }
        }
        
        public static string RejectAccessCode {
            get {
                return ResourceManager.GetString("RejectAccessCode", resourceCulture);
            }
        }
        
        public static string RejectBalance {
            get {
                return ResourceManager.GetString("RejectBalance", resourceCulture);
            }
        }
        
        public static string RejectCost {
            get {
                return ResourceManager.GetString("RejectCost", resourceCulture);
            }
        }
        
        public static string RejectDirections {
            get {
                return ResourceManager.GetString("RejectDirections", resourceCulture);
            }
        }
        
        public static string RejectDuration {
            get {
                return ResourceManager.GetString("RejectDuration", resourceCulture);
            }
        }
        
        public static string RejectPattern {
            get {
                return ResourceManager.GetString("RejectPattern", resourceCulture);
            }
        }
        
        public static string Released {
            get {
                return ResourceManager.GetString("Released", resourceCulture);
            }
        }
        
        public static string ReleasedNew {
            get {
                return ResourceManager.GetString("ReleasedNew", resourceCulture);
            }
        }
        
        public static string ReloadPageAdvice {
            get {
                return ResourceManager.GetString("ReloadPageAdvice", resourceCulture);
            }
        }
        
        public static string RememberLastFilesPositions {
            get {
                return ResourceManager.GetString("RememberLastFilesPositions", resourceCulture);
            }
        }
        
        public static string RememberMe {
            get {
                return ResourceManager.GetString("RememberMe", resourceCulture);
            }
        }
        
        public static string Remote {
            get {
                return ResourceManager.GetString("Remote", resourceCulture);
            }
        }
        
        public static string RemoteCabinet {
            get {
                return ResourceManager.GetString("RemoteCabinet", resourceCulture);
            }
        }
        
        public static string RemoteFolder {
            get {
                return ResourceManager.GetString("RemoteFolder", resourceCulture);
            }
        }
        
        public static string RemoteObserverLogMessage {
            get {
                return ResourceManager.GetString("RemoteObserverLogMessage", resourceCulture);
            }
        }
        
        public static string RemoteObserverManagement {
            get {
                return ResourceManager.GetString("RemoteObserverManagement", resourceCulture);
            }
        }
        
        public static string RemoteObserversError {
            get {
                return ResourceManager.GetString("RemoteObserversError", resourceCulture);
            }
        }
        
        public static string RemoteObserverStopMessage {
            get {
                return ResourceManager.GetString("RemoteObserverStopMessage", resourceCulture);
            }
        }
        
        public static string RemotePath {
            get {
                return ResourceManager.GetString("RemotePath", resourceCulture);
            }
        }
        
        public static string RemoteServerUnavailableToRemove {
            get {
                return ResourceManager.GetString("RemoteServerUnavailableToRemove", resourceCulture);
            }
        }
        
        public static string Remove {
            get {
                return ResourceManager.GetString("Remove", resourceCulture);
            }
        }
        
        public static string RemoveAbonent {
            get {
                return ResourceManager.GetString("RemoveAbonent", resourceCulture);
            }
        }
        
        public static string RemoveAllFromList {
            get {
                return ResourceManager.GetString("RemoveAllFromList", resourceCulture);
            }
        }
        
        public static string RemoveAllFromListMsg {
            get {
                return ResourceManager.GetString("RemoveAllFromListMsg", resourceCulture);
            }
        }
        
        public static string RemoveCategoryMsg {
            get {
                return ResourceManager.GetString("RemoveCategoryMsg", resourceCulture);
            }
        }
        
        public static string RemoveCharsFromDN {
            get {
                return ResourceManager.GetString("RemoveCharsFromDN", resourceCulture);
            }
        }
        
        public static string RemoveDamage {
            get {
                return ResourceManager.GetString("RemoveDamage", resourceCulture);
            }
        }
        
        public static string RemovedDuplicates {
            get {
                return ResourceManager.GetString("RemovedDuplicates", resourceCulture);
            }
        }
        
        public static string RemoveDocument {
            get {
                return ResourceManager.GetString("RemoveDocument", resourceCulture);
            }
        }
        
        public static string RemoveforbiddenMsg {
            get {
                return ResourceManager.GetString("RemoveforbiddenMsg", resourceCulture);
            }
        }
        
        public static string RemoveforbiddenTitle {
            get {
                return ResourceManager.GetString("RemoveforbiddenTitle", resourceCulture);
            }
        }
        
        public static string RemoveFromList {
            get {
                return ResourceManager.GetString("RemoveFromList", resourceCulture);
            }
        }
        
        public static string RemoveFromListMsg {
            get {
                return ResourceManager.GetString("RemoveFromListMsg", resourceCulture);
            }
        }
        
        public static string RemoveLinkServices {
            get {
                return ResourceManager.GetString("RemoveLinkServices", resourceCulture);
            }
        }
        
        public static string RemoveRatesFromSubcodes {
            get {
                return ResourceManager.GetString("RemoveRatesFromSubcodes", resourceCulture);
            }
        }
        
        public static string RemoveRatesMsg {
            get {
                return ResourceManager.GetString("RemoveRatesMsg", resourceCulture);
            }
        }
        
        public static string RemoveRateTitle {
            get {
                return ResourceManager.GetString("RemoveRateTitle", resourceCulture);
            }
        }
        
        public static string RemoveRecentlyAdded {
            get {
                return ResourceManager.GetString("RemoveRecentlyAdded", resourceCulture);
            }
        }
        
        public static string RemoveRestriction {
            get {
                return ResourceManager.GetString("RemoveRestriction", resourceCulture);
            }
        }
        
        public static string RemoveSelection {
            get {
                return ResourceManager.GetString("RemoveSelection", resourceCulture);
            }
        }
        
        public static string RemoveServer {
            get {
                return ResourceManager.GetString("RemoveServer", resourceCulture);
            }
        }
        
        public static string RemoveService {
            get {
                return ResourceManager.GetString("RemoveService", resourceCulture);
            }
        }
        
        public static string RemoveSubscriber {
            get {
                return ResourceManager.GetString("RemoveSubscriber", resourceCulture);
            }
        }
        
        public static string RemoveUnsavedChanges {
            get {
                return ResourceManager.GetString("RemoveUnsavedChanges", resourceCulture);
            }
        }
        
        public static string Rename {
            get {
                return ResourceManager.GetString("Rename", resourceCulture);
            }
        }
    }
}
