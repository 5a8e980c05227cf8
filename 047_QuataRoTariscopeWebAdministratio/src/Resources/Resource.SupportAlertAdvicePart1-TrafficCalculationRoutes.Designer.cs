namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {
        
        public static string SupportAlertAdvicePart1 {
            get {
                return ResourceManager.GetString("SupportAlertAdvicePart1", resourceCulture);
            }
        }
        
        public static string SupportAlertAdvicePart2 {
            get {
                return ResourceManager.GetString("SupportAlertAdvicePart2", resourceCulture);
            }
        }
        
        public static string SupportAlertAdvicePart3 {
            get {
                return ResourceManager.GetString("SupportAlertAdvicePart3", resourceCulture);
            }
        }
        
        public static string SupportMail {
            get {
                return ResourceManager.GetString("SupportMail", resourceCulture);
            }
        }
        
        public static string SupportPeriodExpiredYouCannotUpgrade {
            get {
                return ResourceManager.GetString("SupportPeriodExpiredYouCannotUpgrade", resourceCulture);
            }
        }
        
        public static string SupportTo {
            get {
                return ResourceManager.GetString("SupportTo", resourceCulture);
            }
        }
        
        public static string SureTaxRateSaccessMsg {
            get {
                return ResourceManager.GetString("SureTaxRateSaccessMsg", resourceCulture);
            }
        }
        
        public static string SureTaxService {
            get {
                return ResourceManager.GetString("SureTaxService", resourceCulture);
            }
        }
        
        public static string SureTaxServiceCode {
            get {
                return ResourceManager.GetString("SureTaxServiceCode", resourceCulture);
            }
        }
        
        public static string SvcCallExportName {
            get {
                return ResourceManager.GetString("SvcCallExportName", resourceCulture);
            }
        }
        
        public static string SvcNetFlowName {
            get {
                return ResourceManager.GetString("SvcNetFlowName", resourceCulture);
            }
        }
        
        public static string SvcNetFlowTip {
            get {
                return ResourceManager.GetString("SvcNetFlowTip", resourceCulture);
            }
        }
        
        public static string SystemCategoriesAlert {
            get {
                return ResourceManager.GetString("SystemCategoriesAlert", resourceCulture);
            }
        }
        
        public static string SystemRequirements {
            get {
                return ResourceManager.GetString("SystemRequirements", resourceCulture);
            }
        }
        
        public static string SystemСategories {
            get {
                return ResourceManager.GetString("SystemСategories", resourceCulture);
            }
        }
        
        public static string SysVarCannotDeleteMsg {
            get {
                return ResourceManager.GetString("SysVarCannotDeleteMsg", resourceCulture);
            }
        }
        
        public static string SysVarDeleteMsg {
            get {
                return ResourceManager.GetString("SysVarDeleteMsg", resourceCulture);
            }
        }
        
        public static string SysVarNameNotFreeMsg {
            get {
                return ResourceManager.GetString("SysVarNameNotFreeMsg", resourceCulture);
            }
        }
        
        public static string SysVarNewTitle {
            get {
                return ResourceManager.GetString("SysVarNewTitle", resourceCulture);
            }
        }
        
        public static string SysVarTitle {
            get {
                return ResourceManager.GetString("SysVarTitle", resourceCulture);
            }
        }
        
        public static string SysVarValue {
            get {
                return ResourceManager.GetString("SysVarValue", resourceCulture);
            }
        }
        
        public static string SysVarValuePlaceholder {
            get {
                return ResourceManager.GetString("SysVarValuePlaceholder", resourceCulture);
            }
        }
        
        public static string Table {
            get {
                return ResourceManager.GetString("Table", resourceCulture);
            }
        }
        
        public static string TableJobsAction {
            get {
                return ResourceManager.GetString("TableJobsAction", resourceCulture);
            }
        }
        
        public static string TableJobsDesc {
            get {
                return ResourceManager.GetString("TableJobsDesc", resourceCulture);
            }
        }
        
        public static string TableJobsEmail {
            get {
                return ResourceManager.GetString("TableJobsEmail", resourceCulture);
            }
        }
        
        public static string TableJobsEmailSeveral {
            get {
                return ResourceManager.GetString("TableJobsEmailSeveral", resourceCulture);
            }
        }
        
        public static string TableJobsFilter {
            get {
                return ResourceManager.GetString("TableJobsFilter", resourceCulture);
            }
        }
        
        public static string TableJobsLastDate {
            get {
                return ResourceManager.GetString("TableJobsLastDate", resourceCulture);
            }
        }
        
        public static string TableJobsLastResult {
            get {
                return ResourceManager.GetString("TableJobsLastResult", resourceCulture);
            }
        }
        
        public static string TableJobsMask {
            get {
                return ResourceManager.GetString("TableJobsMask", resourceCulture);
            }
        }
        
        public static string TableJobsName {
            get {
                return ResourceManager.GetString("TableJobsName", resourceCulture);
            }
        }
        
        public static string TableJobsNext {
            get {
                return ResourceManager.GetString("TableJobsNext", resourceCulture);
            }
        }
        
        public static string TableJobsPath {
            get {
                return ResourceManager.GetString("TableJobsPath", resourceCulture);
            }
        }
        
        public static string TableJobsPeriod {
            get {
                return ResourceManager.GetString("TableJobsPeriod", resourceCulture);
            }
        }
        
        public static string TableJobsReport {
            get {
                return ResourceManager.GetString("TableJobsReport", resourceCulture);
            }
        }
        
        public static string TableJobsSend {
            get {
                return ResourceManager.GetString("TableJobsSend", resourceCulture);
            }
        }
        
        public static string TableJobsStatus {
            get {
                return ResourceManager.GetString("TableJobsStatus", resourceCulture);
            }
        }
        
        public static string TableName {
            get {
                return ResourceManager.GetString("TableName", resourceCulture);
            }
        }
        
        public static string TableNamePlaceholder {
            get {
                return ResourceManager.GetString("TableNamePlaceholder", resourceCulture);
            }
        }
        
        public static string Tables {
            get {
                return ResourceManager.GetString("Tables", resourceCulture);
            }
        }
        
        public static string TableSettings {
            get {
                return ResourceManager.GetString("TableSettings", resourceCulture);
            }
        }
        
        public static string TableTotal {
            get {
                return ResourceManager.GetString("TableTotal", resourceCulture);
            }
        }
        
        public static string TakeArgument {
            get {
                return ResourceManager.GetString("TakeArgument", resourceCulture);
            }
        }
        
        public static string TargetCurrencyMode {
            get {
                return ResourceManager.GetString("TargetCurrencyMode", resourceCulture);
            }
        }
        
        public static string TargetMonth {
            get {
                return ResourceManager.GetString("TargetMonth", resourceCulture);
            }
        }
        
        public static string Tariff {
            get {
                return ResourceManager.GetString("Tariff", resourceCulture);
            }
        }
        
        public static string TariffPlanSelection {
            get {
                return ResourceManager.GetString("TariffPlanSelection", resourceCulture);
            }
        }
        
        public static string TarifPlan {
            get {
                return ResourceManager.GetString("TarifPlan", resourceCulture);
            }
        }
        
        public static string TariscopeBuildDescription {
            get {
                return ResourceManager.GetString("TariscopeBuildDescription", resourceCulture);
            }
        }
        
        public static string TariscopeDashboard {
            get {
                return ResourceManager.GetString("TariscopeDashboard", resourceCulture);
            }
        }
        
        public static string TariscopeDatabaseDescription {
            get {
                return ResourceManager.GetString("TariscopeDatabaseDescription", resourceCulture);
            }
        }
        
        public static string TariscopeEditionDescription {
            get {
                return ResourceManager.GetString("TariscopeEditionDescription", resourceCulture);
            }
        }
        
        public static string TariscopeSerialDescription {
            get {
                return ResourceManager.GetString("TariscopeSerialDescription", resourceCulture);
            }
        }
        
        public static string TariscopeSerivce {
            get {
                return ResourceManager.GetString("TariscopeSerivce", resourceCulture);
            }
        }
        
        public static string TariscopeServecesConfigDataSource {
            get {
                return ResourceManager.GetString("TariscopeServecesConfigDataSource", resourceCulture);
            }
        }
        
        public static string TariscopeServicesConfigNewFileEvery {
            get {
                return ResourceManager.GetString("TariscopeServicesConfigNewFileEvery", resourceCulture);
            }
        }
        
        public static string TariscopeServicesConfigRawCDRstorage {
            get {
                return ResourceManager.GetString("TariscopeServicesConfigRawCDRstorage", resourceCulture);
            }
        }
        
        public static string TariscopeServicesConigAdvancedFeatures {
            get {
                return ResourceManager.GetString("TariscopeServicesConigAdvancedFeatures", resourceCulture);
            }
        }
        
        public static string TariscopeSummaryDescription {
            get {
                return ResourceManager.GetString("TariscopeSummaryDescription", resourceCulture);
            }
        }
        
        public static string TariscopeTasks {
            get {
                return ResourceManager.GetString("TariscopeTasks", resourceCulture);
            }
        }
        
        public static string TariscopeUpdatedMsgPart1 {
            get {
                return ResourceManager.GetString("TariscopeUpdatedMsgPart1", resourceCulture);
            }
        }
        
        public static string TariscopeUpdatedMsgPart2 {
            get {
                return ResourceManager.GetString("TariscopeUpdatedMsgPart2", resourceCulture);
            }
        }
        
        public static string TariscopeUrl {
            get {
                return ResourceManager.GetString("TariscopeUrl", resourceCulture);
            }
        }
        
        public static string TariscopeVersionDescription {
            get {
                return ResourceManager.GetString("TariscopeVersionDescription", resourceCulture);
            }
        }
        
        public static string TariscopeViewDetailAll {
            get {
                return ResourceManager.GetString("TariscopeViewDetailAll", resourceCulture);
            }
        }
        
        public static string TariscopeViewDetailSelect {
            get {
                return ResourceManager.GetString("TariscopeViewDetailSelect", resourceCulture);
            }
        }
        
        public static string TarsicopeConnection {
            get {
                return ResourceManager.GetString("TarsicopeConnection", resourceCulture);
            }
        }
        
        public static string TasksReportNameVarPart1 {
            get {
                return ResourceManager.GetString("TasksReportNameVarPart1", resourceCulture);
            }
        }
        
        public static string TasksReportNameVarPart2 {
            get {
                return ResourceManager.GetString("TasksReportNameVarPart2", resourceCulture);
            }
        }
        
        public static string TasksReportNameVarPart3 {
            get {
                return ResourceManager.GetString("TasksReportNameVarPart3", resourceCulture);
            }
        }
        
        public static string TasksStatusFailed {
            get {
                return ResourceManager.GetString("TasksStatusFailed", resourceCulture);
            }
        }
        
        public static string TasksStatusNoTasks {
            get {
                return ResourceManager.GetString("TasksStatusNoTasks", resourceCulture);
            }
        }
        
        public static string TasksStatusNotRunnig {
            get {
                return ResourceManager.GetString("TasksStatusNotRunnig", resourceCulture);
            }
        }
        
        public static string TasksStatusPending {
            get {
                return ResourceManager.GetString("TasksStatusPending", resourceCulture);
            }
        }
        
        public static string TasksStatusStatus {
            get {
                return ResourceManager.GetString("TasksStatusStatus", resourceCulture);
            }
        }
        
        public static string TasksStatusSuccess {
            get {
                return ResourceManager.GetString("TasksStatusSuccess", resourceCulture);
            }
        }
        
        public static string TasksStatusTask {
            get {
                return ResourceManager.GetString("TasksStatusTask", resourceCulture);
            }
        }
        
        public static string TasksStatusTime {
            get {
                return ResourceManager.GetString("TasksStatusTime", resourceCulture);
            }
        }
        
        public static string TasksStatusUnknown {
            get {
                return ResourceManager.GetString("TasksStatusUnknown", resourceCulture);
            }
        }
        
        public static string TasksStatusYesterday {
            get {
                return ResourceManager.GetString("TasksStatusYesterday", resourceCulture);
            }
        }
        
        public static string Tax {
            get {
                return ResourceManager.GetString("Tax", resourceCulture);
            }
        }
        
        public static string TaxCode {
            get {
                return ResourceManager.GetString("TaxCode", resourceCulture);
            }
        }
        
        public static string TaxCodePlaceholder {
            get {
                return ResourceManager.GetString("TaxCodePlaceholder", resourceCulture);
            }
        }
        
        public static string TaxDeleteBtnNo {
            get {
                return ResourceManager.GetString("TaxDeleteBtnNo", resourceCulture);
            }
        }
        
        public static string TaxDeleteBtnYes {
            get {
                return ResourceManager.GetString("TaxDeleteBtnYes", resourceCulture);
            }
        }
        
        public static string TaxDeleteMsg {
            get {
                return ResourceManager.GetString("TaxDeleteMsg", resourceCulture);
            }
        }
        
        public static string TaxDeleteTitle {
            get {
                return ResourceManager.GetString("TaxDeleteTitle", resourceCulture);
            }
        }
        
        public static string Taxing {
            get {
                return ResourceManager.GetString("Taxing", resourceCulture);
            }
        }
        
        public static string TaxSubmit {
            get {
                return ResourceManager.GetString("TaxSubmit", resourceCulture);
            }
        }
        
        public static string TaxTableCode {
            get {
                return ResourceManager.GetString("TaxTableCode", resourceCulture);
            }
        }
        
        public static string TaxTableFullName {
            get {
                return ResourceManager.GetString("TaxTableFullName", resourceCulture);
            }
        }
        
        public static string TaxTablePercentage {
            get {
                return ResourceManager.GetString("TaxTablePercentage", resourceCulture);
            }
        }
        
        public static string TaxTablePlaceholderCode {
            get {
                return ResourceManager.GetString("TaxTablePlaceholderCode", resourceCulture);
            }
        }
        
        public static string TaxTablePlaceholderFullName {
            get {
                return ResourceManager.GetString("TaxTablePlaceholderFullName", resourceCulture);
            }
        }
        
        public static string TaxTablePlaceholderPercentage {
            get {
                return ResourceManager.GetString("TaxTablePlaceholderPercentage", resourceCulture);
            }
        }
        
        public static string TaxTablePlaceholderShortName {
            get {
                return ResourceManager.GetString("TaxTablePlaceholderShortName", resourceCulture);
            }
        }
        
        public static string TaxTableShortName {
            get {
                return ResourceManager.GetString("TaxTableShortName", resourceCulture);
            }
        }
        
        public static string TaxTitleAdd {
            get {
                return ResourceManager.GetString("TaxTitleAdd", resourceCulture);
            }
        }
        
        public static string TaxTitleEdit {
            get {
                return ResourceManager.GetString("TaxTitleEdit", resourceCulture);
            }
        }
        
        public static string TCPClient {
            get {
                return ResourceManager.GetString("TCPClient", resourceCulture);
            }
        }
        
        public static string TCPServer {
            get {
                return ResourceManager.GetString("TCPServer", resourceCulture);
            }
        }
        
        public static string TCXDBConnection {
            get {
                return ResourceManager.GetString("TCXDBConnection", resourceCulture);
            }
        }
        
        public static string TCXExportCallQueueAdvice {
            get {
                return ResourceManager.GetString("TCXExportCallQueueAdvice", resourceCulture);
            }
        }
        
        public static string TCXExportCallQueueInfo {
            get {
                return ResourceManager.GetString("TCXExportCallQueueInfo", resourceCulture);
            }
        }
        
        public static string TCXExportCallQueuePeriod {
            get {
                return ResourceManager.GetString("TCXExportCallQueuePeriod", resourceCulture);
            }
        }
        
        public static string TCXIntegrationDesc {
            get {
                return ResourceManager.GetString("TCXIntegrationDesc", resourceCulture);
            }
        }
        
        public static string TCXIntegrationSettingsTitle {
            get {
                return ResourceManager.GetString("TCXIntegrationSettingsTitle", resourceCulture);
            }
        }
        
        public static string TCXWidgetViewStyle {
            get {
                return ResourceManager.GetString("TCXWidgetViewStyle", resourceCulture);
            }
        }
        
        public static string TCXWidgetViewStyleDetailed {
            get {
                return ResourceManager.GetString("TCXWidgetViewStyleDetailed", resourceCulture);
            }
        }
        
        public static string TCXWidgetViewStyleSimple {
            get {
                return ResourceManager.GetString("TCXWidgetViewStyleSimple", resourceCulture);
            }
        }
        
        public static string Telephone {
            get {
                return ResourceManager.GetString("Telephone", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo1 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo1", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo2 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo2", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo3 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo3", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo31 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo31", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo32 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo32", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo33 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo33", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo34 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo34", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo35 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo35", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo36 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo36", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo4 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo4", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfo5 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfo5", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfoC1 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfoC1", resourceCulture);
            }
        }
        
        public static string TelephoneCodesInfoC4 {
            get {
                return ResourceManager.GetString("TelephoneCodesInfoC4", resourceCulture);
            }
        }
        
        public static string TelephonePlaceholder {
            get {
                return ResourceManager.GetString("TelephonePlaceholder", resourceCulture);
            }
        }
        
        public static string TelephoneType {
            get {
                return ResourceManager.GetString("TelephoneType", resourceCulture);
            }
        }
        
        public static string TempFolder {
            get {
                return ResourceManager.GetString("TempFolder", resourceCulture);
            }
        }
        
        public static string TempFolderPlaceholder {
            get {
                return ResourceManager.GetString("TempFolderPlaceholder", resourceCulture);
            }
        }
        
        public static string TerminateReasonCallAwardedAndDeliveredInAnEstablishedChannel {
            get {
                return ResourceManager.GetString("TerminateReasonCallAwardedAndDeliveredInAnEstablishedChannel", resourceCulture);
            }
        }
        
        public static string TerminateReasonCallRejected {
            get {
                return ResourceManager.GetString("TerminateReasonCallRejected", resourceCulture);
            }
        }
        
        public static string TerminateReasonCallsplit {
            get {
                return ResourceManager.GetString("TerminateReasonCallsplit", resourceCulture);
            }
        }
        
        public static string TerminateReasonCallsplitCisco {
            get {
                return ResourceManager.GetString("TerminateReasonCallsplitCisco", resourceCulture);
            }
        }
        
        public static string TerminateReasonChannelNotAvailable {
            get {
                return ResourceManager.GetString("TerminateReasonChannelNotAvailable", resourceCulture);
            }
        }
        
        public static string TerminateReasonChannelUnacceptable {
            get {
                return ResourceManager.GetString("TerminateReasonChannelUnacceptable", resourceCulture);
            }
        }
        
        public static string TerminateReasonDestinationoutoforder {
            get {
                return ResourceManager.GetString("TerminateReasonDestinationoutoforder", resourceCulture);
            }
        }
        
        public static string TerminateReasonFacilitiesRejected {
            get {
                return ResourceManager.GetString("TerminateReasonFacilitiesRejected", resourceCulture);
            }
        }
        
        public static string TerminateReasonInvalidNumberFormat {
            get {
                return ResourceManager.GetString("TerminateReasonInvalidNumberFormat", resourceCulture);
            }
        }
        
        public static string TerminateReasonMisdialedTrunkPrefix {
            get {
                return ResourceManager.GetString("TerminateReasonMisdialedTrunkPrefix", resourceCulture);
            }
        }
        
        public static string TerminateReasonNetworkOutOfOrder {
            get {
                return ResourceManager.GetString("TerminateReasonNetworkOutOfOrder", resourceCulture);
            }
        }
        
        public static string TerminateReasonNoAnswerUserAlterted {
            get {
                return ResourceManager.GetString("TerminateReasonNoAnswerUserAlterted", resourceCulture);
            }
        }
        
        public static string TerminateReasonNoChannelAvailable {
            get {
                return ResourceManager.GetString("TerminateReasonNoChannelAvailable", resourceCulture);
            }
        }
        
        public static string TerminateReasonNonSelectedUserClearing {
            get {
                return ResourceManager.GetString("TerminateReasonNonSelectedUserClearing", resourceCulture);
            }
        }
        
        public static string TerminateReasonNormalCallClearing {
            get {
                return ResourceManager.GetString("TerminateReasonNormalCallClearing", resourceCulture);
            }
        }
        
        public static string TerminateReasonNormalUnspecified {
            get {
                return ResourceManager.GetString("TerminateReasonNormalUnspecified", resourceCulture);
            }
        }
        
        public static string TerminateReasonNoRouteToDestination {
            get {
                return ResourceManager.GetString("TerminateReasonNoRouteToDestination", resourceCulture);
            }
        }
        
        public static string TerminateReasonNoRouteToSpecifiedTransitNetwork {
            get {
                return ResourceManager.GetString("TerminateReasonNoRouteToSpecifiedTransitNetwork", resourceCulture);
            }
        }
        
        public static string TerminateReasonNoUserResponding {
            get {
                return ResourceManager.GetString("TerminateReasonNoUserResponding", resourceCulture);
            }
        }
        
        public static string TerminateReasonNumberChanged {
            get {
                return ResourceManager.GetString("TerminateReasonNumberChanged", resourceCulture);
            }
        }
        
        public static string TerminateReasonNumberPorted {
            get {
                return ResourceManager.GetString("TerminateReasonNumberPorted", resourceCulture);
            }
        }
        
        public static string TerminateReasonRoutingError {
            get {
                return ResourceManager.GetString("TerminateReasonRoutingError", resourceCulture);
            }
        }
        
        public static string TerminateReasonSendSpecialInformationTone {
            get {
                return ResourceManager.GetString("TerminateReasonSendSpecialInformationTone", resourceCulture);
            }
        }
        
        public static string TerminateReasonSubscriberAbsent {
            get {
                return ResourceManager.GetString("TerminateReasonSubscriberAbsent", resourceCulture);
            }
        }
        
        public static string TerminateReasonTemporaryFailure {
            get {
                return ResourceManager.GetString("TerminateReasonTemporaryFailure", resourceCulture);
            }
        }
        
        public static string TerminateReasonUnassignedNumber {
            get {
                return ResourceManager.GetString("TerminateReasonUnassignedNumber", resourceCulture);
            }
        }
        
        public static string TerminateReasonUnknown {
            get {
                return ResourceManager.GetString("TerminateReasonUnknown", resourceCulture);
            }
        }
        
        public static string TerminateReasonUserBusy {
            get {
                return ResourceManager.GetString("TerminateReasonUserBusy", resourceCulture);
            }
        }
        
        public static string Terminator {
            get {
                return ResourceManager.GetString("Terminator", resourceCulture);
            }
        }
        
        public static string TerminatorPrefix {
            get {
                return ResourceManager.GetString("TerminatorPrefix", resourceCulture);
            }
        }
        
        public static string TerminatorPrefixPlaceholder {
            get {
                return ResourceManager.GetString("TerminatorPrefixPlaceholder", resourceCulture);
            }
        }
        
        public static string TestTCXConnection {
            get {
                return ResourceManager.GetString("TestTCXConnection", resourceCulture);
            }
        }
        
        public static string Text {
            get {
                return ResourceManager.GetString("Text", resourceCulture);
            }
        }
        
        public static string TextMode {
            get {
                return ResourceManager.GetString("TextMode", resourceCulture);
            }
        }
        
        public static string Th {
            get {
                return ResourceManager.GetString("Th", resourceCulture);
            }
        }
        
        public static string TheLatestNewsFeed {
            get {
                return ResourceManager.GetString("TheLatestNewsFeed", resourceCulture);
            }
        }
        
        public static string TheReasonForCompletion {
            get {
                return ResourceManager.GetString("TheReasonForCompletion", resourceCulture);
            }
        }
        
        public static string Thursday {
            get {
                return ResourceManager.GetString("Thursday", resourceCulture);
            }
        }
        
        public static string Time {
            get {
                return ResourceManager.GetString("Time", resourceCulture);
            }
        }
        
        public static string TimeDifference {
            get {
                return ResourceManager.GetString("TimeDifference", resourceCulture);
            }
        }
        
        public static string TimeDifferencePlaceholder {
            get {
                return ResourceManager.GetString("TimeDifferencePlaceholder", resourceCulture);
            }
        }
        
        public static string TimeFor {
            get {
                return ResourceManager.GetString("TimeFor", resourceCulture);
            }
        }
        
        public static string TimeFormat {
            get {
                return ResourceManager.GetString("TimeFormat", resourceCulture);
            }
        }
        
        public static string TimeLeft {
            get {
                return ResourceManager.GetString("TimeLeft", resourceCulture);
            }
        }
        
        public static string TimeSpend {
            get {
                return ResourceManager.GetString("TimeSpend", resourceCulture);
            }
        }
        
        public static string TimeToWork {
            get {
                return ResourceManager.GetString("TimeToWork", resourceCulture);
            }
        }
        
        public static string TMin {
            get {
                return ResourceManager.GetString("TMin", resourceCulture);
            }
        }
        
        public static string To {
            get {
                return ResourceManager.GetString("To", resourceCulture);
            }
        }
        
        public static string ToAbonent {
            get {
                return ResourceManager.GetString("ToAbonent", resourceCulture);
            }
        }
        
        public static string ToAllLanguages {
            get {
                return ResourceManager.GetString("ToAllLanguages", resourceCulture);
            }
        }
        
        public static string ToBegin {
            get {
                return ResourceManager.GetString("ToBegin", resourceCulture);
            }
        }
        
        public static string TollFreeNumber {
            get {
                return ResourceManager.GetString("TollFreeNumber", resourceCulture);
            }
        }
        
        public static string ToLocalDateTime {
            get {
                return ResourceManager.GetString("ToLocalDateTime", resourceCulture);
            }
        }
        
        public static string ToPlaceholder {
            get {
                return ResourceManager.GetString("ToPlaceholder", resourceCulture);
            }
        }
        
        public static string ToQueue {
            get {
                return ResourceManager.GetString("ToQueue", resourceCulture);
            }
        }
        
        public static string ToSaveIt {
            get {
                return ResourceManager.GetString("ToSaveIt", resourceCulture);
            }
        }
        
        public static string ToStartClickStart {
            get {
                return ResourceManager.GetString("ToStartClickStart", resourceCulture);
            }
        }
        
        public static string TotalDebt {
            get {
                return ResourceManager.GetString("TotalDebt", resourceCulture);
            }
        }
        
        public static string TotalObservers {
            get {
                return ResourceManager.GetString("TotalObservers", resourceCulture);
            }
        }
        
        public static string TotalPayments {
            get {
                return ResourceManager.GetString("TotalPayments", resourceCulture);
            }
        }
        
        public static string TotalSeconds {
            get {
                return ResourceManager.GetString("TotalSeconds", resourceCulture);
            }
        }
        
        public static string TotalTax {
            get {
                return ResourceManager.GetString("TotalTax", resourceCulture);
            }
        }
        
        public static string ToTelephone {
            get {
                return ResourceManager.GetString("ToTelephone", resourceCulture);
            }
        }
        
        public static string ToUpdate {
            get {
                return ResourceManager.GetString("ToUpdate", resourceCulture);
            }
        }
        
        public static string ToUpdateBtn {
            get {
                return ResourceManager.GetString("ToUpdateBtn", resourceCulture);
            }
        }
        
        public static string TracingData {
            get {
                return ResourceManager.GetString("TracingData", resourceCulture);
            }
        }
        
        public static string TrafficCalculateCalculate {
            get {
                return ResourceManager.GetString("TrafficCalculateCalculate", resourceCulture);
            }
        }
        
        public static string TrafficCalculateSelectRoutesPlaceholder {
            get {
                return ResourceManager.GetString("TrafficCalculateSelectRoutesPlaceholder", resourceCulture);
            }
        }
        
        public static string TrafficCalculateSelectViewsPlaceholder {
            get {
                return ResourceManager.GetString("TrafficCalculateSelectViewsPlaceholder", resourceCulture);
            }
        }
        
        public static string TrafficCalculation {
            get {
                return ResourceManager.GetString("TrafficCalculation", resourceCulture);
            }
        }
        
        public static string TrafficCalculationCalls {
            get {
                return ResourceManager.GetString("TrafficCalculationCalls", resourceCulture);
            }
        }
        
        public static string TrafficCalculationCallsLeft {
            get {
                return ResourceManager.GetString("TrafficCalculationCallsLeft", resourceCulture);
            }
        }
        
        public static string TrafficCalculationChange {
            get {
                return ResourceManager.GetString("TrafficCalculationChange", resourceCulture);
            }
        }
        
        public static string TrafficCalculationDownload {
            get {
                return ResourceManager.GetString("TrafficCalculationDownload", resourceCulture);
            }
        }
        
        public static string TrafficCalculationDownloadTitle {
            get {
                return ResourceManager.GetString("TrafficCalculationDownloadTitle", resourceCulture);
            }
        }
        
        public static string TrafficCalculationFrom {
            get {
                return ResourceManager.GetString("TrafficCalculationFrom", resourceCulture);
            }
        }
        
        public static string TrafficCalculationGateway {
            get {
                return ResourceManager.GetString("TrafficCalculationGateway", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriod_Day {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriod_Day", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriod_Hour {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriod_Hour", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriod_Minute {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriod_Minute", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriod_Month {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriod_Month", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriod_Week {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriod_Week", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriod_Year {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriod_Year", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodOne_Day {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodOne_Day", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodOne_Hour {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodOne_Hour", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodOne_Minute {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodOne_Minute", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodOne_Month {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodOne_Month", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodOne_Week {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodOne_Week", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodOne_Year {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodOne_Year", resourceCulture);
            }
        }
        
        public static string TrafficCalculationPeriodStart {
            get {
                return ResourceManager.GetString("TrafficCalculationPeriodStart", resourceCulture);
            }
        }
        
        public static string TrafficCalculationRout {
            get {
                return ResourceManager.GetString("TrafficCalculationRout", resourceCulture);
            }
        }
        
        public static string TrafficCalculationRoutes {
            get {
                return ResourceManager.GetString("TrafficCalculationRoutes", resourceCulture);
            }
        }
    }
}
