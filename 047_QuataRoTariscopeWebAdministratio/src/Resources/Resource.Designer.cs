namespace QuataRo.Tariscope.WebAdministration.Resources {
    using System;
    
    
    public partial class Resource {
        
        public static string AttachAccessCodeAdvice {
            get {
                return ResourceManager.GetString("AttachAccessCodeAdvice", resourceCulture);
            }
        }
        
        public static string AttachAccessCodeDialnumber {
            get {
                return ResourceManager.GetString("AttachAccessCodeDialnumber", resourceCulture);
            }
        }
        
        public static string AttachAccessCodePlaceholder {
            get {
                return ResourceManager.GetString("AttachAccessCodePlaceholder", resourceCulture);
            }
        }
        
        public static string AttemtsRerun {
            get {
                return ResourceManager.GetString("AttemtsRerun", resourceCulture);
            }
        }
        
        public static string AttemtsRerunPlaceholder {
            get {
                return ResourceManager.GetString("AttemtsRerunPlaceholder", resourceCulture);
            }
        }
        
        public static string Attribute {
            get {
                return ResourceManager.GetString("Attribute", resourceCulture);
            }
        }
        
        public static string Attributes {
            get {
                return ResourceManager.GetString("Attributes", resourceCulture);
            }
        }
        
        public static string AuthCode {
            get {
                return ResourceManager.GetString("AuthCode", resourceCulture);
            }
        }
        
        public static string AuthDescription {
            get {
                return ResourceManager.GetString("AuthDescription", resourceCulture);
            }
        }
        
        public static string Authentication {
            get {
                return ResourceManager.GetString("Authentication", resourceCulture);
            }
        }
        
        public static string AuthenticationTitle {
            get {
                return ResourceManager.GetString("AuthenticationTitle", resourceCulture);
            }
        }
        
        public static string AuthMethod {
            get {
                return ResourceManager.GetString("AuthMethod", resourceCulture);
            }
        }
        
        public static string Author {
            get {
                return ResourceManager.GetString("Author", resourceCulture);
            }
        }
        
        public static string Authorization {
            get {
                return ResourceManager.GetString("Authorization", resourceCulture);
            }
        }
        
        public static string AuthorizationDescriptionPart1 {
            get {
                return ResourceManager.GetString("AuthorizationDescriptionPart1", resourceCulture);
            }
        }
        
        public static string AuthorizationDescriptionPart2 {
            get {
                return ResourceManager.GetString("AuthorizationDescriptionPart2", resourceCulture);
            }
        }
        
        public static string AuthServerResponse {
            get {
                return ResourceManager.GetString("AuthServerResponse", resourceCulture);
            }
        }
        
        public static string AutoCreatePeriodDontCreate {
            get {
                return ResourceManager.GetString("AutoCreatePeriodDontCreate", resourceCulture);
            }
        }
        
        public static string AutoCreatePeriodEveryDay {
            get {
                return ResourceManager.GetString("AutoCreatePeriodEveryDay", resourceCulture);
            }
        }
        
        public static string AutoCreatePeriodEveryMonth {
            get {
                return ResourceManager.GetString("AutoCreatePeriodEveryMonth", resourceCulture);
            }
        }
        
        public static string AutoCreatePeriodEveryWeek {
            get {
                return ResourceManager.GetString("AutoCreatePeriodEveryWeek", resourceCulture);
            }
        }
        
        public static string AutoCreatePeriodEveryYear {
            get {
                return ResourceManager.GetString("AutoCreatePeriodEveryYear", resourceCulture);
            }
        }
        
        public static string AutoCreatePeriodNever {
            get {
                return ResourceManager.GetString("AutoCreatePeriodNever", resourceCulture);
            }
        }
        
        public static string AutoCreateSubscribers {
            get {
                return ResourceManager.GetString("AutoCreateSubscribers", resourceCulture);
            }
        }
        
        public static string AutoFillRoutesAndGatewaysItem {
            get {
                return ResourceManager.GetString("AutoFillRoutesAndGatewaysItem", resourceCulture);
            }
        }
        
        public static string AutoFillRoutesAndGatewaysMsg {
            get {
                return ResourceManager.GetString("AutoFillRoutesAndGatewaysMsg", resourceCulture);
            }
        }
        
        public static string AutoFindParent {
            get {
                return ResourceManager.GetString("AutoFindParent", resourceCulture);
            }
        }
        
        public static string AutomaticallyAddMissingSubscribers {
            get {
                return ResourceManager.GetString("AutomaticallyAddMissingSubscribers", resourceCulture);
            }
        }
        
        public static string Automaticdirectiondetection {
            get {
                return ResourceManager.GetString("Automaticdirectiondetection", resourceCulture);
            }
        }
        
        public static string AutoPageRefresh {
            get {
                return ResourceManager.GetString("AutoPageRefresh", resourceCulture);
            }
        }
        
        public static string AutoRefreshWidgets {
            get {
                return ResourceManager.GetString("AutoRefreshWidgets", resourceCulture);
            }
        }
        
        public static string AuxAdded {
            get {
                return ResourceManager.GetString("AuxAdded", resourceCulture);
            }
        }
        
        public static string AuxilaryIdentifier {
            get {
                return ResourceManager.GetString("AuxilaryIdentifier", resourceCulture);
            }
        }
        
        public static string AuxilaryIdentifierEmpty {
            get {
                return ResourceManager.GetString("AuxilaryIdentifierEmpty", resourceCulture);
            }
        }
        
        public static string AuxilaryIdentifierPlcaholder {
            get {
                return ResourceManager.GetString("AuxilaryIdentifierPlcaholder", resourceCulture);
            }
        }
        
        public static string AuxilaryIdentifiers {
            get {
                return ResourceManager.GetString("AuxilaryIdentifiers", resourceCulture);
            }
        }
        
        public static string AuxiliaryID {
            get {
                return ResourceManager.GetString("AuxiliaryID", resourceCulture);
            }
        }
        
        public static string Available {
            get {
                return ResourceManager.GetString("Available", resourceCulture);
            }
        }
        
        public static string AvailableSeciton {
            get {
                return ResourceManager.GetString("AvailableSeciton", resourceCulture);
            }
        }
        
        public static string AvailableTools {
            get {
                return ResourceManager.GetString("AvailableTools", resourceCulture);
            }
        }
        
        public static string AvailableWidgets {
            get {
                return ResourceManager.GetString("AvailableWidgets", resourceCulture);
            }
        }
        
        public static string Avaliable {
            get {
                return ResourceManager.GetString("Avaliable", resourceCulture);
            }
        }
        
        public static string AvgRingTimePlaceholder {
            get {
                return ResourceManager.GetString("AvgRingTimePlaceholder", resourceCulture);
            }
        }
        
        public static string Back {
            get {
                return ResourceManager.GetString("Back", resourceCulture);
            }
        }
        
        public static string BackgroundRecharge {
            get {
                return ResourceManager.GetString("BackgroundRecharge", resourceCulture);
            }
        }
        
        public static string BackgroundRechargeAlreadyStarted {
            get {
                return ResourceManager.GetString("BackgroundRechargeAlreadyStarted", resourceCulture);
            }
        }
        
        public static string BackgroundRechargeAlreadyStartedAnother {
            get {
                return ResourceManager.GetString("BackgroundRechargeAlreadyStartedAnother", resourceCulture);
            }
        }
        
        public static string BackgroundRechargeStarted {
            get {
                return ResourceManager.GetString("BackgroundRechargeStarted", resourceCulture);
            }
        }
        
        public static string BackToAbonent {
            get {
                return ResourceManager.GetString("BackToAbonent", resourceCulture);
            }
        }
        
        public static string BackToAbonents {
            get {
                return ResourceManager.GetString("BackToAbonents", resourceCulture);
            }
        }
        
        public static string BackToContent {
            get {
                return ResourceManager.GetString("BackToContent", resourceCulture);
            }
        }
        
        public static string BackToExtensions {
            get {
                return ResourceManager.GetString("BackToExtensions", resourceCulture);
            }
        }
        
        public static string BackToHome {
            get {
                return ResourceManager.GetString("BackToHome", resourceCulture);
            }
        }
        
        public static string BackToObserversManagement {
            get {
                return ResourceManager.GetString("BackToObserversManagement", resourceCulture);
            }
        }
        
        public static string BackToProviders {
            get {
                return ResourceManager.GetString("BackToProviders", resourceCulture);
            }
        }
        
        public static string BackToReports {
            get {
                return ResourceManager.GetString("BackToReports", resourceCulture);
            }
        }
        
        public static string BackToServiceSettings {
            get {
                return ResourceManager.GetString("BackToServiceSettings", resourceCulture);
            }
        }
        
        public static string BackToSettings {
            get {
                return ResourceManager.GetString("BackToSettings", resourceCulture);
            }
        }
        
        public static string BackupFolderNotEsist {
            get {
                return ResourceManager.GetString("BackupFolderNotEsist", resourceCulture);
            }
        }
        
        public static string BadKey {
            get {
                return ResourceManager.GetString("BadKey", resourceCulture);
            }
        }
        
        public static string Balance {
            get {
                return ResourceManager.GetString("Balance", resourceCulture);
            }
        }
        
        public static string BalancePlaceholder {
            get {
                return ResourceManager.GetString("BalancePlaceholder", resourceCulture);
            }
        }
        
        public static string BalanceThreshold {
            get {
                return ResourceManager.GetString("BalanceThreshold", resourceCulture);
            }
        }
        
        public static string Bank {
            get {
                return ResourceManager.GetString("Bank", resourceCulture);
            }
        }
        
        public static string BankAccount {
            get {
                return ResourceManager.GetString("BankAccount", resourceCulture);
            }
        }
        
        public static string BankAccountPlaceholder {
            get {
                return ResourceManager.GetString("BankAccountPlaceholder", resourceCulture);
            }
        }
        
        public static string BankAddress {
            get {
                return ResourceManager.GetString("BankAddress", resourceCulture);
            }
        }
        
        public static string BankCode {
            get {
                return ResourceManager.GetString("BankCode", resourceCulture);
            }
        }
        
        public static string BankCodePlaceholder {
            get {
                return ResourceManager.GetString("BankCodePlaceholder", resourceCulture);
            }
        }
        
        public static string BankMFO {
            get {
                return ResourceManager.GetString("BankMFO", resourceCulture);
            }
        }
        
        public static string BankName {
            get {
                return ResourceManager.GetString("BankName", resourceCulture);
            }
        }
        
        public static string BankNamePlaceholder {
            get {
                return ResourceManager.GetString("BankNamePlaceholder", resourceCulture);
            }
        }
        
        public static string BankTitle {
            get {
                return ResourceManager.GetString("BankTitle", resourceCulture);
            }
        }
        
        public static string BankTitlePlaceholder {
            get {
                return ResourceManager.GetString("BankTitlePlaceholder", resourceCulture);
            }
        }
        
        public static string BatchFile {
            get {
                return ResourceManager.GetString("BatchFile", resourceCulture);
            }
        }
        
        public static string BatchManualy {
            get {
                return ResourceManager.GetString("BatchManualy", resourceCulture);
            }
        }
        
        public static string BatchPayment {
            get {
                return ResourceManager.GetString("BatchPayment", resourceCulture);
            }
        }
        
        public static string BatchPayments {
            get {
                return ResourceManager.GetString("BatchPayments", resourceCulture);
            }
        }
        
        public static string BatchPaymentsFile {
            get {
                return ResourceManager.GetString("BatchPaymentsFile", resourceCulture);
            }
        }
        
        public static string BatchPrice {
            get {
                return ResourceManager.GetString("BatchPrice", resourceCulture);
            }
        }
        
        public static string BearerToken {
            get {
                return ResourceManager.GetString("BearerToken", resourceCulture);
            }
        }
        
        public static string Begin {
            get {
                return ResourceManager.GetString("Begin", resourceCulture);
            }
        }
        
        public static string BeginPlaceholder {
            get {
                return ResourceManager.GetString("BeginPlaceholder", resourceCulture);
            }
        }
        
        public static string Bind {
            get {
                return ResourceManager.GetString("Bind", resourceCulture);
            }
        }
        
        public static string BindedServices {
            get {
                return ResourceManager.GetString("BindedServices", resourceCulture);
            }
        }
        
        public static string BindServices {
            get {
                return ResourceManager.GetString("BindServices", resourceCulture);
            }
        }
        
        public static string Birthday {
            get {
                return ResourceManager.GetString("Birthday", resourceCulture);
            }
        }
        
        public static string BlockBtn {
            get {
                return ResourceManager.GetString("BlockBtn", resourceCulture);
            }
        }
        
        public static string BlockingTitle {
            get {
                return ResourceManager.GetString("BlockingTitle", resourceCulture);
            }
        }
        
        public static string BlockMinutes {
            get {
                return ResourceManager.GetString("BlockMinutes", resourceCulture);
            }
        }
        
        public static string BlockMinutesPlaceholder {
            get {
                return ResourceManager.GetString("BlockMinutesPlaceholder", resourceCulture);
            }
        }
        
        public static string BlockUser {
            get {
                return ResourceManager.GetString("BlockUser", resourceCulture);
            }
        }
        
        public static string BreakWizardMsg {
            get {
                return ResourceManager.GetString("BreakWizardMsg", resourceCulture);
            }
        }
        
        public static string BriefInfo {
            get {
                return ResourceManager.GetString("BriefInfo", resourceCulture);
            }
        }
        
        public static string BriefInfotitle {
            get {
                return ResourceManager.GetString("BriefInfotitle", resourceCulture);
            }
        }
        
        public static string BrokenDN {
            get {
                return ResourceManager.GetString("BrokenDN", resourceCulture);
            }
        }
        
        public static string BrokenDNsChoiceFile {
            get {
                return ResourceManager.GetString("BrokenDNsChoiceFile", resourceCulture);
            }
        }
        
        public static string BrokenDNsImport {
            get {
                return ResourceManager.GetString("BrokenDNsImport", resourceCulture);
            }
        }
        
        public static string BrokenDNsImportStep1 {
            get {
                return ResourceManager.GetString("BrokenDNsImportStep1", resourceCulture);
            }
        }
        
        public static string Browser {
            get {
                return ResourceManager.GetString("Browser", resourceCulture);
            }
        }
        
        public static string BtnOK {
            get {
                return ResourceManager.GetString("BtnOK", resourceCulture);
            }
        }
        
        public static string Budgetary {
            get {
                return ResourceManager.GetString("Budgetary", resourceCulture);
            }
        }
        
        public static string Building {
            get {
                return ResourceManager.GetString("Building", resourceCulture);
            }
        }
        
        public static string BuildingPlaceholder {
            get {
                return ResourceManager.GetString("BuildingPlaceholder", resourceCulture);
            }
        }
        
        public static string BundleAddSvc {
            get {
                return ResourceManager.GetString("BundleAddSvc", resourceCulture);
            }
        }
        
        public static string BundleDeactivate {
            get {
                return ResourceManager.GetString("BundleDeactivate", resourceCulture);
            }
        }
        
        public static string BundleDeactivation {
            get {
                return ResourceManager.GetString("BundleDeactivation", resourceCulture);
            }
        }
        
        public static string BundleDeactivationMsg {
            get {
                return ResourceManager.GetString("BundleDeactivationMsg", resourceCulture);
            }
        }
        
        public static string BundleDeleteCannotMsg {
            get {
                return ResourceManager.GetString("BundleDeleteCannotMsg", resourceCulture);
            }
        }
        
        public static string BundleDeleteMsg {
            get {
                return ResourceManager.GetString("BundleDeleteMsg", resourceCulture);
            }
        }
        
        public static string BundleDeleteSvc1Msg {
            get {
                return ResourceManager.GetString("BundleDeleteSvc1Msg", resourceCulture);
            }
        }
        
        public static string BundleDeleteSvc2Msg {
            get {
                return ResourceManager.GetString("BundleDeleteSvc2Msg", resourceCulture);
            }
        }
        
        public static string BundleEdit {
            get {
                return ResourceManager.GetString("BundleEdit", resourceCulture);
            }
        }
        
        public static string BundleNew {
            get {
                return ResourceManager.GetString("BundleNew", resourceCulture);
            }
        }
        
        public static string BundleQuantityPlaceholder {
            get {
                return ResourceManager.GetString("BundleQuantityPlaceholder", resourceCulture);
            }
        }
        
        public static string Bundles {
            get {
                return ResourceManager.GetString("Bundles", resourceCulture);
            }
        }
        
        public static string BundlesCharged {
            get {
                return ResourceManager.GetString("BundlesCharged", resourceCulture);
            }
        }
        
        public static string BundleServiceWillBeCharged {
            get {
                return ResourceManager.GetString("BundleServiceWillBeCharged", resourceCulture);
            }
        }
        
        public static string BundleServiceWillBeUpdated {
            get {
                return ResourceManager.GetString("BundleServiceWillBeUpdated", resourceCulture);
            }
        }
        
        public static string BundlesSelect {
            get {
                return ResourceManager.GetString("BundlesSelect", resourceCulture);
            }
        }
        
        public static string BundlesServices {
            get {
                return ResourceManager.GetString("BundlesServices", resourceCulture);
            }
        }
        
        public static string BussineUnit {
            get {
                return ResourceManager.GetString("BussineUnit", resourceCulture);
            }
        }
        
        public static string BussineUnitPlaceholder {
            get {
                return ResourceManager.GetString("BussineUnitPlaceholder", resourceCulture);
            }
        }
        
        public static string BuyURL {
            get {
                return ResourceManager.GetString("BuyURL", resourceCulture);
            }
        }
        
        public static string CacheClearedMsg {
            get {
                return ResourceManager.GetString("CacheClearedMsg", resourceCulture);
            }
        }
        
        public static string CacheInfoLine1 {
            get {
                return ResourceManager.GetString("CacheInfoLine1", resourceCulture);
            }
        }
        
        public static string CacheInfoLine2 {
            get {
                return ResourceManager.GetString("CacheInfoLine2", resourceCulture);
            }
        }
        
        public static string CacheSizePlaceholder {
            get {
                return ResourceManager.GetString("CacheSizePlaceholder", resourceCulture);
            }
        }
        
        public static string Cahrge {
            get {
                return ResourceManager.GetString("Cahrge", resourceCulture);
            }
        }
        
        public static string CahrgePlaceholder {
            get {
                return ResourceManager.GetString("CahrgePlaceholder", resourceCulture);
            }
        }
        
        public static string CallAnalyzerSettings {
            get {
                return ResourceManager.GetString("CallAnalyzerSettings", resourceCulture);
            }
        }
        
        public static string CallAndTrafficUsed {
            get {
                return ResourceManager.GetString("CallAndTrafficUsed", resourceCulture);
            }
        }
        
        public static string CallCategoryWithAbonent {
            get {
                return ResourceManager.GetString("CallCategoryWithAbonent", resourceCulture);
            }
        }
        
        public static string CallCategoryWithAbonentFound {
            get {
                return ResourceManager.GetString("CallCategoryWithAbonentFound", resourceCulture);
            }
        }
        
        public static string CallCategoryWithAbonentNotFound {
            get {
                return ResourceManager.GetString("CallCategoryWithAbonentNotFound", resourceCulture);
            }
        }
        
        public static string CallDate {
            get {
                return ResourceManager.GetString("CallDate", resourceCulture);
            }
        }
        
        public static string CallDetailsSearch {
            get {
                return ResourceManager.GetString("CallDetailsSearch", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchAllWord {
            get {
                return ResourceManager.GetString("CallDetailsSearchAllWord", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchBtn {
            get {
                return ResourceManager.GetString("CallDetailsSearchBtn", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchCaseSens {
            get {
                return ResourceManager.GetString("CallDetailsSearchCaseSens", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchInTable {
            get {
                return ResourceManager.GetString("CallDetailsSearchInTable", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchPlaceholder {
            get {
                return ResourceManager.GetString("CallDetailsSearchPlaceholder", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchReset {
            get {
                return ResourceManager.GetString("CallDetailsSearchReset", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchText {
            get {
                return ResourceManager.GetString("CallDetailsSearchText", resourceCulture);
            }
        }
        
        public static string CallDetailsSearchWhere {
            get {
                return ResourceManager.GetString("CallDetailsSearchWhere", resourceCulture);
            }
        }
        
        public static string CallDetailsTitle {
            get {
                return ResourceManager.GetString("CallDetailsTitle", resourceCulture);
            }
        }
        
        public static string CallDirection {
            get {
                return ResourceManager.GetString("CallDirection", resourceCulture);
            }
        }
        
        public static string CallDirectionIncoming {
            get {
                return ResourceManager.GetString("CallDirectionIncoming", resourceCulture);
            }
        }
        
        public static string CallDirectionInternal {
            get {
                return ResourceManager.GetString("CallDirectionInternal", resourceCulture);
            }
        }
        
        public static string CallDirectionNotSelected {
            get {
                return ResourceManager.GetString("CallDirectionNotSelected", resourceCulture);
            }
        }
        
        public static string CallDirectionOutgoing {
            get {
                return ResourceManager.GetString("CallDirectionOutgoing", resourceCulture);
            }
        }
        
        public static string CallDirectionTransit {
            get {
                return ResourceManager.GetString("CallDirectionTransit", resourceCulture);
            }
        }
        
        public static string CallDirectionUnknown {
            get {
                return ResourceManager.GetString("CallDirectionUnknown", resourceCulture);
            }
        }
        
        public static string CalledParty {
            get {
                return ResourceManager.GetString("CalledParty", resourceCulture);
            }
        }
        
        public static string CalledParty_Short {
            get {
                return ResourceManager.GetString("CalledParty_Short", resourceCulture);
            }
        }
        
        public static string CallExportAlertHere {
            get {
                return ResourceManager.GetString("CallExportAlertHere", resourceCulture);
            }
        }
        
        public static string CallExportAlertNotSameConnection {
            get {
                return ResourceManager.GetString("CallExportAlertNotSameConnection", resourceCulture);
            }
        }
        
        public static string CallExportAlertSameConnection {
            get {
                return ResourceManager.GetString("CallExportAlertSameConnection", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceNotInstalledPart1 {
            get {
                return ResourceManager.GetString("CallExportAlertServiceNotInstalledPart1", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceNotInstalledPart2 {
            get {
                return ResourceManager.GetString("CallExportAlertServiceNotInstalledPart2", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceNotWorkingPart1 {
            get {
                return ResourceManager.GetString("CallExportAlertServiceNotWorkingPart1", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceNotWorkingPart2 {
            get {
                return ResourceManager.GetString("CallExportAlertServiceNotWorkingPart2", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceUndefined {
            get {
                return ResourceManager.GetString("CallExportAlertServiceUndefined", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceWorkingPart1 {
            get {
                return ResourceManager.GetString("CallExportAlertServiceWorkingPart1", resourceCulture);
            }
        }
        
        public static string CallExportAlertServiceWorkingPart2 {
            get {
                return ResourceManager.GetString("CallExportAlertServiceWorkingPart2", resourceCulture);
            }
        }
        
        public static string CallExportAlertSettingsSavedFail {
            get {
                return ResourceManager.GetString("CallExportAlertSettingsSavedFail", resourceCulture);
            }
        }
        
        public static string CallExportAlertSettingsSavedSuccess {
            get {
                return ResourceManager.GetString("CallExportAlertSettingsSavedSuccess", resourceCulture);
            }
        }
        
        public static string CallExportAlertSettingsWasChanged {
            get {
                return ResourceManager.GetString("CallExportAlertSettingsWasChanged", resourceCulture);
            }
        }
        
        public static string CallExportSvcTip {
            get {
                return ResourceManager.GetString("CallExportSvcTip", resourceCulture);
            }
        }
        
        public static string CallForSelectedMonth {
            get {
                return ResourceManager.GetString("CallForSelectedMonth", resourceCulture);
            }
        }
        
        public static string CallID {
            get {
                return ResourceManager.GetString("CallID", resourceCulture);
            }
        }
        
        public static string CallingParty {
            get {
                return ResourceManager.GetString("CallingParty", resourceCulture);
            }
        }
        
        public static string CallingUserAsOriginator {
            get {
                return ResourceManager.GetString("CallingUserAsOriginator", resourceCulture);
            }
        }
        
        public static string Calls {
            get {
                return ResourceManager.GetString("Calls", resourceCulture);
            }
        }
        
        public static string CallsAndTraficUsed {
            get {
                return ResourceManager.GetString("CallsAndTraficUsed", resourceCulture);
            }
        }
        
        public static string CallsNoLastDay {
            get {
                return ResourceManager.GetString("CallsNoLastDay", resourceCulture);
            }
        }
        
        public static string CallTime {
            get {
                return ResourceManager.GetString("CallTime", resourceCulture);
            }
        }
        
        public static string CallTracingTitle {
            get {
                return ResourceManager.GetString("CallTracingTitle", resourceCulture);
            }
        }
        
        public static string CallTransfer {
            get {
                return ResourceManager.GetString("CallTransfer", resourceCulture);
            }
        }
        
        public static string CallType {
            get {
                return ResourceManager.GetString("CallType", resourceCulture);
            }
        }
        
        public static string CallType_CallStart {
            get {
                return ResourceManager.GetString("CallType_CallStart", resourceCulture);
            }
        }
        
        public static string CallType_Corporate {
            get {
                return ResourceManager.GetString("CallType_Corporate", resourceCulture);
            }
        }
        
        public static string CallType_DTDuration {
            get {
                return ResourceManager.GetString("CallType_DTDuration", resourceCulture);
            }
        }
        
        public static string CallType_DTTraffic {
            get {
                return ResourceManager.GetString("CallType_DTTraffic", resourceCulture);
            }
        }
        
        public static string CallType_FreeLine {
            get {
                return ResourceManager.GetString("CallType_FreeLine", resourceCulture);
            }
        }
        
        public static string CallType_Incoming {
            get {
                return ResourceManager.GetString("CallType_Incoming", resourceCulture);
            }
        }
        
        public static string CallType_Internal {
            get {
                return ResourceManager.GetString("CallType_Internal", resourceCulture);
            }
        }
        
        public static string CallType_International {
            get {
                return ResourceManager.GetString("CallType_International", resourceCulture);
            }
        }
        
        public static string CallType_Local {
            get {
                return ResourceManager.GetString("CallType_Local", resourceCulture);
            }
        }
        
        public static string CallType_MMS {
            get {
                return ResourceManager.GetString("CallType_MMS", resourceCulture);
            }
        }
        
        public static string CallType_Mobile {
            get {
                return ResourceManager.GetString("CallType_Mobile", resourceCulture);
            }
        }
        
        public static string CallType_National {
            get {
                return ResourceManager.GetString("CallType_National", resourceCulture);
            }
        }
        
        public static string CallType_NV {
            get {
                return ResourceManager.GetString("CallType_NV", resourceCulture);
            }
        }
        
        public static string CallType_PaidLine {
            get {
                return ResourceManager.GetString("CallType_PaidLine", resourceCulture);
            }
        }
        
        public static string CallType_SMS {
            get {
                return ResourceManager.GetString("CallType_SMS", resourceCulture);
            }
        }
        
        public static string CallType_Transit {
            get {
                return ResourceManager.GetString("CallType_Transit", resourceCulture);
            }
        }
        
        public static string CallType_Unknown {
            get {
                return ResourceManager.GetString("CallType_Unknown", resourceCulture);
            }
        }
        
        public static string CallType_VoIP {
            get {
                return ResourceManager.GetString("CallType_VoIP", resourceCulture);
            }
        }
        
        public static string CallTypeCallStart {
            get {
                return ResourceManager.GetString("CallTypeCallStart", resourceCulture);
            }
        }
        
        public static string CallTypeCorporate {
            get {
                return ResourceManager.GetString("CallTypeCorporate", resourceCulture);
            }
        }
        
        public static string CallTypeDetection {
            get {
                return ResourceManager.GetString("CallTypeDetection", resourceCulture);
            }
        }
        
        public static string CallTypeDTD {
            get {
                return ResourceManager.GetString("CallTypeDTD", resourceCulture);
            }
        }
        
        public static string CallTypeDTT {
            get {
                return ResourceManager.GetString("CallTypeDTT", resourceCulture);
            }
        }
        
        public static string CallTypeIncoming {
            get {
                return ResourceManager.GetString("CallTypeIncoming", resourceCulture);
            }
        }
        
        public static string CallTypeInternal {
            get {
                return ResourceManager.GetString("CallTypeInternal", resourceCulture);
            }
        }
        
        public static string CallTypeInternational {
            get {
                return ResourceManager.GetString("CallTypeInternational", resourceCulture);
            }
        }
        
        public static string CallTypeLocal {
            get {
                return ResourceManager.GetString("CallTypeLocal", resourceCulture);
            }
        }
        
        public static string CallTypeMMS {
            get {
                return ResourceManager.GetString("CallTypeMMS", resourceCulture);
            }
        }
        
        public static string CallTypeMobile {
            get {
                return ResourceManager.GetString("CallTypeMobile", resourceCulture);
            }
        }
        
        public static string CallTypeNational {
            get {
                return ResourceManager.GetString("CallTypeNational", resourceCulture);
            }
        }
        
        public static string CallTypeSMS {
            get {
                return ResourceManager.GetString("CallTypeSMS", resourceCulture);
            }
        }
        
        public static string CallTypesNotSelected {
            get {
                return ResourceManager.GetString("CallTypesNotSelected", resourceCulture);
            }
        }
        
        public static string CallTypeTransit {
            get {
                return ResourceManager.GetString("CallTypeTransit", resourceCulture);
            }
        }
        
        public static string CallTypeUnknown {
            get {
                return ResourceManager.GetString("CallTypeUnknown", resourceCulture);
            }
        }
        
        public static string CallTypeVoIP {
            get {
                return ResourceManager.GetString("CallTypeVoIP", resourceCulture);
            }
        }
        
        public static string CallWithoutAbonent {
            get {
                return ResourceManager.GetString("CallWithoutAbonent", resourceCulture);
            }
        }
        
        public static string CallWithoutAbonentMsg {
            get {
                return ResourceManager.GetString("CallWithoutAbonentMsg", resourceCulture);
            }
        }
        
        public static string Cancel {
            get {
                return ResourceManager.GetString("Cancel", resourceCulture);
            }
        }
        
        public static string CancelChanges {
            get {
                return ResourceManager.GetString("CancelChanges", resourceCulture);
            }
        }
        
        public static string CancelWorkOrder {
            get {
                return ResourceManager.GetString("CancelWorkOrder", resourceCulture);
            }
        }
        
        public static string CancelWorkOrderMsg {
            get {
                return ResourceManager.GetString("CancelWorkOrderMsg", resourceCulture);
            }
        }
        
        public static string CannoAddCode {
            get {
                return ResourceManager.GetString("CannoAddCode", resourceCulture);
            }
        }
        
        public static string CannotBlockYourSelft {
            get {
                return ResourceManager.GetString("CannotBlockYourSelft", resourceCulture);
            }
        }
        
        public static string CannotDeleteNodeMsg {
            get {
                return ResourceManager.GetString("CannotDeleteNodeMsg", resourceCulture);
            }
        }
        
        public static string CannotDeletePBX {
            get {
                return ResourceManager.GetString("CannotDeletePBX", resourceCulture);
            }
        }
        
        public static string CannotDeleteSelectedItems {
            get {
                return ResourceManager.GetString("CannotDeleteSelectedItems", resourceCulture);
            }
        }
        
        public static string CannotDeleteThisRatePlane {
            get {
                return ResourceManager.GetString("CannotDeleteThisRatePlane", resourceCulture);
            }
        }
        
        public static string CannotMoveTelephonesMsg {
            get {
                return ResourceManager.GetString("CannotMoveTelephonesMsg", resourceCulture);
            }
        }
        
        public static string CannotMoveTelephonesToRootMsg {
            get {
                return ResourceManager.GetString("CannotMoveTelephonesToRootMsg", resourceCulture);
            }
        }
        
        public static string CannotReturnToPrevStep {
            get {
                return ResourceManager.GetString("CannotReturnToPrevStep", resourceCulture);
            }
        }
        
        public static string CannotUpdateCode {
            get {
                return ResourceManager.GetString("CannotUpdateCode", resourceCulture);
            }
        }
        
        public static string CanRunReports {
            get {
                return ResourceManager.GetString("CanRunReports", resourceCulture);
            }
        }
        
        public static string CanUseHTML {
            get {
                return ResourceManager.GetString("CanUseHTML", resourceCulture);
            }
        }
    }
}
