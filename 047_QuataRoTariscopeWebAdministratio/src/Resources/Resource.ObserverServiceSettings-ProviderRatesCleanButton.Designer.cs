namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {

        #region ResourceFileProperty
        public static string ObserverServiceSettings {
            get {
                return ResourceManager.GetString("ObserverServiceSettings", resourceCulture);
            }
        }

        public static string ObserversList {
            get {
                return ResourceManager.GetString("ObserversList", resourceCulture);
            }
        }

        public static string ObserversNotExists {
            get {
                return ResourceManager.GetString("ObserversNotExists", resourceCulture);
            }
        }

        public static string ObserverStatusContinuePending {
            get {
                return ResourceManager.GetString("ObserverStatusContinuePending", resourceCulture);
            }
        }

        public static string ObserverStatusPaused {
            get {
                return ResourceManager.GetString("ObserverStatusPaused", resourceCulture);
            }
        }

        public static string ObserverStatusPausePending {
            get {
                return ResourceManager.GetString("ObserverStatusPausePending", resourceCulture);
            }
        }

        public static string ObserverStatusRunning {
            get {
                return ResourceManager.GetString("ObserverStatusRunning", resourceCulture);
            }
        }

        public static string ObserverStatusStartPending {
            get {
                return ResourceManager.GetString("ObserverStatusStartPending", resourceCulture);
            }
        }

        public static string ObserverStatusStopped {
            get {
                return ResourceManager.GetString("ObserverStatusStopped", resourceCulture);
            }
        }

        public static string ObserverStatusStopPending {
            get {
                return ResourceManager.GetString("ObserverStatusStopPending", resourceCulture);
            }
        }

        public static string OfficeFlat {
            get {
                return ResourceManager.GetString("OfficeFlat", resourceCulture);
            }
        }

        public static string OfficeFlatPlaceholder {
            get {
                return ResourceManager.GetString("OfficeFlatPlaceholder", resourceCulture);
            }
        }

        public static string Offline {
            get {
                return ResourceManager.GetString("Offline", resourceCulture);
            }
        }

        public static string OlderThan {
            get {
                return ResourceManager.GetString("OlderThan", resourceCulture);
            }
        }

        public static string OneTimeServiceCharge {
            get {
                return ResourceManager.GetString("OneTimeServiceCharge", resourceCulture);
            }
        }

        public static string OneTimeServiceStep1Desc {
            get {
                return ResourceManager.GetString("OneTimeServiceStep1Desc", resourceCulture);
            }
        }

        public static string Online {
            get {
                return ResourceManager.GetString("Online", resourceCulture);
            }
        }

        public static string OnlineCharging {
            get {
                return ResourceManager.GetString("OnlineCharging", resourceCulture);
            }
        }

        public static string OnlyAnswered {
            get {
                return ResourceManager.GetString("OnlyAnswered", resourceCulture);
            }
        }

        public static string OnlyMissed {
            get {
                return ResourceManager.GetString("OnlyMissed", resourceCulture);
            }
        }

        public static string OnPersonalAccount {
            get {
                return ResourceManager.GetString("OnPersonalAccount", resourceCulture);
            }
        }

        public static string Open {
            get {
                return ResourceManager.GetString("Open", resourceCulture);
            }
        }

        public static string OpenAccount {
            get {
                return ResourceManager.GetString("OpenAccount", resourceCulture);
            }
        }

        public static string OpenArchive {
            get {
                return ResourceManager.GetString("OpenArchive", resourceCulture);
            }
        }

        public static string OpenConnectionOnStart {
            get {
                return ResourceManager.GetString("OpenConnectionOnStart", resourceCulture);
            }
        }

        public static string OpenInNewWindow {
            get {
                return ResourceManager.GetString("OpenInNewWindow", resourceCulture);
            }
        }

        public static string OpenObserverScripts {
            get {
                return ResourceManager.GetString("OpenObserverScripts", resourceCulture);
            }
        }

        public static string OpenProfile {
            get {
                return ResourceManager.GetString("OpenProfile", resourceCulture);
            }
        }

        public static string OpenSettings {
            get {
                return ResourceManager.GetString("OpenSettings", resourceCulture);
            }
        }

        public static string OpenSubscriberDetails {
            get {
                return ResourceManager.GetString("OpenSubscriberDetails", resourceCulture);
            }
        }

        public static string OperationInterval {
            get {
                return ResourceManager.GetString("OperationInterval", resourceCulture);
            }
        }

        public static string Optional {
            get {
                return ResourceManager.GetString("Optional", resourceCulture);
            }
        }

        public static string OptionalField {
            get {
                return ResourceManager.GetString("OptionalField", resourceCulture);
            }
        }

        public static string OrHigher {
            get {
                return ResourceManager.GetString("OrHigher", resourceCulture);
            }
        }

        public static string Orientation {
            get {
                return ResourceManager.GetString("Orientation", resourceCulture);
            }
        }

        public static string Originator {
            get {
                return ResourceManager.GetString("Originator", resourceCulture);
            }
        }

        public static string OtherMethods {
            get {
                return ResourceManager.GetString("OtherMethods", resourceCulture);
            }
        }

        public static string OurMail {
            get {
                return ResourceManager.GetString("OurMail", resourceCulture);
            }
        }

        public static string OutgoingDirection {
            get {
                return ResourceManager.GetString("OutgoingDirection", resourceCulture);
            }
        }

        public static string OutgoingDirection2 {
            get {
                return ResourceManager.GetString("OutgoingDirection2", resourceCulture);
            }
        }

        public static string Owner {
            get {
                return ResourceManager.GetString("Owner", resourceCulture);
            }
        }

        public static string PageFormat {
            get {
                return ResourceManager.GetString("PageFormat", resourceCulture);
            }
        }

        public static string PaperFormat {
            get {
                return ResourceManager.GetString("PaperFormat", resourceCulture);
            }
        }

        public static string Pass6Symbols {
            get {
                return ResourceManager.GetString("Pass6Symbols", resourceCulture);
            }
        }

        public static string PassAndKeybAuth {
            get {
                return ResourceManager.GetString("PassAndKeybAuth", resourceCulture);
            }
        }

        public static string PassAuth {
            get {
                return ResourceManager.GetString("PassAuth", resourceCulture);
            }
        }

        public static string PassChangeTitle {
            get {
                return ResourceManager.GetString("PassChangeTitle", resourceCulture);
            }
        }

        public static string PassiveMode {
            get {
                return ResourceManager.GetString("PassiveMode", resourceCulture);
            }
        }

        public static string PassRessetTitle {
            get {
                return ResourceManager.GetString("PassRessetTitle", resourceCulture);
            }
        }

        public static string Password {
            get {
                return ResourceManager.GetString("Password", resourceCulture);
            }
        }

        public static string PasswordError {
            get {
                return ResourceManager.GetString("PasswordError", resourceCulture);
            }
        }

        public static string PasswordGeneratingResult {
            get {
                return ResourceManager.GetString("PasswordGeneratingResult", resourceCulture);
            }
        }

        public static string PasswordMinLenght {
            get {
                return ResourceManager.GetString("PasswordMinLenght", resourceCulture);
            }
        }

        public static string PasswordRequest {
            get {
                return ResourceManager.GetString("PasswordRequest", resourceCulture);
            }
        }

        public static string PasswordsDontMatch {
            get {
                return ResourceManager.GetString("PasswordsDontMatch", resourceCulture);
            }
        }

        public static string PasswordsNotMatch {
            get {
                return ResourceManager.GetString("PasswordsNotMatch", resourceCulture);
            }
        }

        public static string PasswordUpdated {
            get {
                return ResourceManager.GetString("PasswordUpdated", resourceCulture);
            }
        }

        public static string PasswordUpdatedAdvice {
            get {
                return ResourceManager.GetString("PasswordUpdatedAdvice", resourceCulture);
            }
        }

        public static string PasswordUpdatedAdvice_1 {
            get {
                return ResourceManager.GetString("PasswordUpdatedAdvice_1", resourceCulture);
            }
        }

        public static string PasswordUpdatedAdvice_2 {
            get {
                return ResourceManager.GetString("PasswordUpdatedAdvice_2", resourceCulture);
            }
        }

        public static string PasswordUpdatedAdvice_3 {
            get {
                return ResourceManager.GetString("PasswordUpdatedAdvice_3", resourceCulture);
            }
        }

        public static string Path {
            get {
                return ResourceManager.GetString("Path", resourceCulture);
            }
        }

        public static string PathPlaceholder {
            get {
                return ResourceManager.GetString("PathPlaceholder", resourceCulture);
            }
        }

        public static string Pattern {
            get {
                return ResourceManager.GetString("Pattern", resourceCulture);
            }
        }

        public static string PatternBodyDesc {
            get {
                return ResourceManager.GetString("PatternBodyDesc", resourceCulture);
            }
        }

        public static string PatternPlaceholder {
            get {
                return ResourceManager.GetString("PatternPlaceholder", resourceCulture);
            }
        }

        public static string PauseLog {
            get {
                return ResourceManager.GetString("PauseLog", resourceCulture);
            }
        }

        public static string PayBtn {
            get {
                return ResourceManager.GetString("PayBtn", resourceCulture);
            }
        }

        public static string Payment {
            get {
                return ResourceManager.GetString("Payment", resourceCulture);
            }
        }

        public static string PaymentDate {
            get {
                return ResourceManager.GetString("PaymentDate", resourceCulture);
            }
        }

        public static string PaymentDateTitle {
            get {
                return ResourceManager.GetString("PaymentDateTitle", resourceCulture);
            }
        }

        public static string PaymentDateTitlePlaceholder {
            get {
                return ResourceManager.GetString("PaymentDateTitlePlaceholder", resourceCulture);
            }
        }

        public static string PaymentError {
            get {
                return ResourceManager.GetString("PaymentError", resourceCulture);
            }
        }

        public static string PaymentForecastPart1 {
            get {
                return ResourceManager.GetString("PaymentForecastPart1", resourceCulture);
            }
        }

        public static string PaymentForecastPart2 {
            get {
                return ResourceManager.GetString("PaymentForecastPart2", resourceCulture);
            }
        }

        public static string PaymentMethod {
            get {
                return ResourceManager.GetString("PaymentMethod", resourceCulture);
            }
        }

        public static string PaymentReport {
            get {
                return ResourceManager.GetString("PaymentReport", resourceCulture);
            }
        }

        public static string Payments {
            get {
                return ResourceManager.GetString("Payments", resourceCulture);
            }
        }

        public static string PaymentSuccess {
            get {
                return ResourceManager.GetString("PaymentSuccess", resourceCulture);
            }
        }

        public static string PaymentSuccessMessage {
            get {
                return ResourceManager.GetString("PaymentSuccessMessage", resourceCulture);
            }
        }

        public static string PaymentThreshold {
            get {
                return ResourceManager.GetString("PaymentThreshold", resourceCulture);
            }
        }

        public static string PaymentThresholdPlaceholder {
            get {
                return ResourceManager.GetString("PaymentThresholdPlaceholder", resourceCulture);
            }
        }

        public static string PaymentTitle {
            get {
                return ResourceManager.GetString("PaymentTitle", resourceCulture);
            }
        }

        public static string PaymentTitlePlaceholder {
            get {
                return ResourceManager.GetString("PaymentTitlePlaceholder", resourceCulture);
            }
        }

        public static string PaymentType {
            get {
                return ResourceManager.GetString("PaymentType", resourceCulture);
            }
        }

        public static string PaymentType_BA {
            get {
                return ResourceManager.GetString("PaymentType_BA", resourceCulture);
            }
        }

        public static string PaymentType_Cash {
            get {
                return ResourceManager.GetString("PaymentType_Cash", resourceCulture);
            }
        }

        public static string PaymentType_PC {
            get {
                return ResourceManager.GetString("PaymentType_PC", resourceCulture);
            }
        }

        public static string PaymentType_Receipt {
            get {
                return ResourceManager.GetString("PaymentType_Receipt", resourceCulture);
            }
        }

        public static string PaymentType_Unknown {
            get {
                return ResourceManager.GetString("PaymentType_Unknown", resourceCulture);
            }
        }

        public static string PaymentType_Web {
            get {
                return ResourceManager.GetString("PaymentType_Web", resourceCulture);
            }
        }

        public static string PaymenttypeTitle {
            get {
                return ResourceManager.GetString("PaymenttypeTitle", resourceCulture);
            }
        }

        public static string PayPalClientId {
            get {
                return ResourceManager.GetString("PayPalClientId", resourceCulture);
            }
        }

        public static string PayPalClientIdPlaceholder {
            get {
                return ResourceManager.GetString("PayPalClientIdPlaceholder", resourceCulture);
            }
        }

        public static string PayPalClientSecret {
            get {
                return ResourceManager.GetString("PayPalClientSecret", resourceCulture);
            }
        }

        public static string PayPalClientSecretPlaceholder {
            get {
                return ResourceManager.GetString("PayPalClientSecretPlaceholder", resourceCulture);
            }
        }

        public static string PayPalFeePayer {
            get {
                return ResourceManager.GetString("PayPalFeePayer", resourceCulture);
            }
        }

        public static string Pbx {
            get {
                return ResourceManager.GetString("Pbx", resourceCulture);
            }
        }

        public static string PbxDnPlan {
            get {
                return ResourceManager.GetString("PbxDnPlan", resourceCulture);
            }
        }

        public static string PBXEditAdviceMissingProfile {
            get {
                return ResourceManager.GetString("PBXEditAdviceMissingProfile", resourceCulture);
            }
        }

        public static string PBXEditAdviceMissingProfileEnd {
            get {
                return ResourceManager.GetString("PBXEditAdviceMissingProfileEnd", resourceCulture);
            }
        }

        public static string PBXEditAdviceMissingProfileLink {
            get {
                return ResourceManager.GetString("PBXEditAdviceMissingProfileLink", resourceCulture);
            }
        }

        public static string PBXIDSeparationTip {
            get {
                return ResourceManager.GetString("PBXIDSeparationTip", resourceCulture);
            }
        }

        public static string PbxNodes {
            get {
                return ResourceManager.GetString("PbxNodes", resourceCulture);
            }
        }

        public static string PbxPrefixes {
            get {
                return ResourceManager.GetString("PbxPrefixes", resourceCulture);
            }
        }

        public static string PbxQty {
            get {
                return ResourceManager.GetString("PbxQty", resourceCulture);
            }
        }

        public static string PBXQuantity {
            get {
                return ResourceManager.GetString("PBXQuantity", resourceCulture);
            }
        }

        public static string PbxResctrictionClasses {
            get {
                return ResourceManager.GetString("PbxResctrictionClasses", resourceCulture);
            }
        }

        public static string PbxRoutesAndGateways {
            get {
                return ResourceManager.GetString("PbxRoutesAndGateways", resourceCulture);
            }
        }

        public static string PBXs {
            get {
                return ResourceManager.GetString("PBXs", resourceCulture);
            }
        }

        public static string PBXSelection {
            get {
                return ResourceManager.GetString("PBXSelection", resourceCulture);
            }
        }

        public static string Performers {
            get {
                return ResourceManager.GetString("Performers", resourceCulture);
            }
        }

        public static string Period {
            get {
                return ResourceManager.GetString("Period", resourceCulture);
            }
        }

        public static string PeriodCustomMonth {
            get {
                return ResourceManager.GetString("PeriodCustomMonth", resourceCulture);
            }
        }

        public static string PeriodCustomPeriod {
            get {
                return ResourceManager.GetString("PeriodCustomPeriod", resourceCulture);
            }
        }

        public static string PeriodCustomYear {
            get {
                return ResourceManager.GetString("PeriodCustomYear", resourceCulture);
            }
        }

        public static string PeriodicAction {
            get {
                return ResourceManager.GetString("PeriodicAction", resourceCulture);
            }
        }

        public static string PeriodicChargedMsg {
            get {
                return ResourceManager.GetString("PeriodicChargedMsg", resourceCulture);
            }
        }

        public static string PeriodLock {
            get {
                return ResourceManager.GetString("PeriodLock", resourceCulture);
            }
        }

        public static string PeriodLockMsg {
            get {
                return ResourceManager.GetString("PeriodLockMsg", resourceCulture);
            }
        }

        public static string PeriodNoFilter {
            get {
                return ResourceManager.GetString("PeriodNoFilter", resourceCulture);
            }
        }

        public static string PeriodPreviousMonth {
            get {
                return ResourceManager.GetString("PeriodPreviousMonth", resourceCulture);
            }
        }

        public static string PeriodPreviousWeek {
            get {
                return ResourceManager.GetString("PeriodPreviousWeek", resourceCulture);
            }
        }

        public static string PeriodPreviousYear {
            get {
                return ResourceManager.GetString("PeriodPreviousYear", resourceCulture);
            }
        }

        public static string PeriodThisMonth {
            get {
                return ResourceManager.GetString("PeriodThisMonth", resourceCulture);
            }
        }

        public static string PeriodThisWeek {
            get {
                return ResourceManager.GetString("PeriodThisWeek", resourceCulture);
            }
        }

        public static string PeriodThisYear {
            get {
                return ResourceManager.GetString("PeriodThisYear", resourceCulture);
            }
        }

        public static string PeriodToday {
            get {
                return ResourceManager.GetString("PeriodToday", resourceCulture);
            }
        }

        public static string PeriodYesterday {
            get {
                return ResourceManager.GetString("PeriodYesterday", resourceCulture);
            }
        }

        public static string Persiod12Hours {
            get {
                return ResourceManager.GetString("Persiod12Hours", resourceCulture);
            }
        }

        public static string Persiod6Hours {
            get {
                return ResourceManager.GetString("Persiod6Hours", resourceCulture);
            }
        }

        public static string PersiodLastHour {
            get {
                return ResourceManager.GetString("PersiodLastHour", resourceCulture);
            }
        }

        public static string PersonalArea {
            get {
                return ResourceManager.GetString("PersonalArea", resourceCulture);
            }
        }

        public static string PersonalAreaAccount {
            get {
                return ResourceManager.GetString("PersonalAreaAccount", resourceCulture);
            }
        }

        public static string PersonalAreaNotConfigured {
            get {
                return ResourceManager.GetString("PersonalAreaNotConfigured", resourceCulture);
            }
        }

        public static string PersonalAreaPayments {
            get {
                return ResourceManager.GetString("PersonalAreaPayments", resourceCulture);
            }
        }

        public static string PersonalAreaService {
            get {
                return ResourceManager.GetString("PersonalAreaService", resourceCulture);
            }
        }

        public static string PersonalAreaSettings {
            get {
                return ResourceManager.GetString("PersonalAreaSettings", resourceCulture);
            }
        }

        public static string PersonalAreaSettingsUpdated {
            get {
                return ResourceManager.GetString("PersonalAreaSettingsUpdated", resourceCulture);
            }
        }

        public static string PersonalAreaUrlAdvice {
            get {
                return ResourceManager.GetString("PersonalAreaUrlAdvice", resourceCulture);
            }
        }

        public static string PersonalCode {
            get {
                return ResourceManager.GetString("PersonalCode", resourceCulture);
            }
        }

        public static string PersonalCodePlaceholder {
            get {
                return ResourceManager.GetString("PersonalCodePlaceholder", resourceCulture);
            }
        }

        public static string PersonalCost {
            get {
                return ResourceManager.GetString("PersonalCost", resourceCulture);
            }
        }

        public static string PersonalCostassigned {
            get {
                return ResourceManager.GetString("PersonalCostassigned", resourceCulture);
            }
        }

        public static string PersonalCostNotAssigned {
            get {
                return ResourceManager.GetString("PersonalCostNotAssigned", resourceCulture);
            }
        }

        public static string PersonalData {
            get {
                return ResourceManager.GetString("PersonalData", resourceCulture);
            }
        }

        public static string Phonebook {
            get {
                return ResourceManager.GetString("Phonebook", resourceCulture);
            }
        }

        public static string PhoneCodeSatrtZero {
            get {
                return ResourceManager.GetString("PhoneCodeSatrtZero", resourceCulture);
            }
        }

        public static string PhoneCodesSearch {
            get {
                return ResourceManager.GetString("PhoneCodesSearch", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCallCategory {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCallCategory", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCallTypeReplace {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCallTypeReplace", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCodeA {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCodeA", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCodeANotFound {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCodeANotFound", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCodeANotFoundExtended {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCodeANotFoundExtended", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCodeB {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCodeB", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCodeBNotFound {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCodeBNotFound", resourceCulture);
            }
        }

        public static string PhoneCodesSearchCodeBNotFoundExtended {
            get {
                return ResourceManager.GetString("PhoneCodesSearchCodeBNotFoundExtended", resourceCulture);
            }
        }

        public static string PhoneCodesSearchNoRate {
            get {
                return ResourceManager.GetString("PhoneCodesSearchNoRate", resourceCulture);
            }
        }

        public static string PhoneNumbers {
            get {
                return ResourceManager.GetString("PhoneNumbers", resourceCulture);
            }
        }

        public static string PhonesInCache {
            get {
                return ResourceManager.GetString("PhonesInCache", resourceCulture);
            }
        }

        public static string PieСhart {
            get {
                return ResourceManager.GetString("PieСhart", resourceCulture);
            }
        }

        public static string Pin {
            get {
                return ResourceManager.GetString("Pin", resourceCulture);
            }
        }

        public static string PlanActivationDate {
            get {
                return ResourceManager.GetString("PlanActivationDate", resourceCulture);
            }
        }

        public static string PlansChangeScheme {
            get {
                return ResourceManager.GetString("PlansChangeScheme", resourceCulture);
            }
        }

        public static string PlanUpdateInterval {
            get {
                return ResourceManager.GetString("PlanUpdateInterval", resourceCulture);
            }
        }

        public static string PlayLog {
            get {
                return ResourceManager.GetString("PlayLog", resourceCulture);
            }
        }

        public static string PleaseEnterCategory {
            get {
                return ResourceManager.GetString("PleaseEnterCategory", resourceCulture);
            }
        }

        public static string Port {
            get {
                return ResourceManager.GetString("Port", resourceCulture);
            }
        }

        public static string PortBaudRate {
            get {
                return ResourceManager.GetString("PortBaudRate", resourceCulture);
            }
        }

        public static string PortDataBits {
            get {
                return ResourceManager.GetString("PortDataBits", resourceCulture);
            }
        }

        public static string PortDiscardNulls {
            get {
                return ResourceManager.GetString("PortDiscardNulls", resourceCulture);
            }
        }

        public static string PortHandshake {
            get {
                return ResourceManager.GetString("PortHandshake", resourceCulture);
            }
        }

        public static string PortParity {
            get {
                return ResourceManager.GetString("PortParity", resourceCulture);
            }
        }

        public static string PortPlaceholder {
            get {
                return ResourceManager.GetString("PortPlaceholder", resourceCulture);
            }
        }

        public static string Portrait {
            get {
                return ResourceManager.GetString("Portrait", resourceCulture);
            }
        }

        public static string PortStopBits {
            get {
                return ResourceManager.GetString("PortStopBits", resourceCulture);
            }
        }

        public static string POSTMethod {
            get {
                return ResourceManager.GetString("POSTMethod", resourceCulture);
            }
        }

        public static string PredictedInterval {
            get {
                return ResourceManager.GetString("PredictedInterval", resourceCulture);
            }
        }

        public static string PredictedPayment {
            get {
                return ResourceManager.GetString("PredictedPayment", resourceCulture);
            }
        }

        public static string PredictionSvcDesc {
            get {
                return ResourceManager.GetString("PredictionSvcDesc", resourceCulture);
            }
        }

        public static string PredictionSvcEditAlert {
            get {
                return ResourceManager.GetString("PredictionSvcEditAlert", resourceCulture);
            }
        }

        public static string PredictionSvcName {
            get {
                return ResourceManager.GetString("PredictionSvcName", resourceCulture);
            }
        }

        public static string PredictionSvcNotWorking {
            get {
                return ResourceManager.GetString("PredictionSvcNotWorking", resourceCulture);
            }
        }

        public static string Preferential {
            get {
                return ResourceManager.GetString("Preferential", resourceCulture);
            }
        }

        public static string Prefix {
            get {
                return ResourceManager.GetString("Prefix", resourceCulture);
            }
        }

        public static string PrefixAlert {
            get {
                return ResourceManager.GetString("PrefixAlert", resourceCulture);
            }
        }

        public static string PrefixAsAuthCode3cx {
            get {
                return ResourceManager.GetString("PrefixAsAuthCode3cx", resourceCulture);
            }
        }

        public static string PrefixAsAuthCodeCheckBox {
            get {
                return ResourceManager.GetString("PrefixAsAuthCodeCheckBox", resourceCulture);
            }
        }

        public static string PrefixCodeIsMask {
            get {
                return ResourceManager.GetString("PrefixCodeIsMask", resourceCulture);
            }
        }

        public static string PrefixePlaceholder {
            get {
                return ResourceManager.GetString("PrefixePlaceholder", resourceCulture);
            }
        }

        public static string Prefixes {
            get {
                return ResourceManager.GetString("Prefixes", resourceCulture);
            }
        }

        public static string PrefixesProcessing {
            get {
                return ResourceManager.GetString("PrefixesProcessing", resourceCulture);
            }
        }

        public static string PrefixesProcessingFound {
            get {
                return ResourceManager.GetString("PrefixesProcessingFound", resourceCulture);
            }
        }

        public static string PrefixesProcessingNotFound {
            get {
                return ResourceManager.GetString("PrefixesProcessingNotFound", resourceCulture);
            }
        }

        public static string PrefixesProcessingProviderNotOverrided {
            get {
                return ResourceManager.GetString("PrefixesProcessingProviderNotOverrided", resourceCulture);
            }
        }

        public static string PrefixesProcessingProviderOverrided {
            get {
                return ResourceManager.GetString("PrefixesProcessingProviderOverrided", resourceCulture);
            }
        }

        public static string PrefixPatternAdvice {
            get {
                return ResourceManager.GetString("PrefixPatternAdvice", resourceCulture);
            }
        }

        public static string Preset {
            get {
                return ResourceManager.GetString("Preset", resourceCulture);
            }
        }

        public static string Presets {
            get {
                return ResourceManager.GetString("Presets", resourceCulture);
            }
        }

        public static string PrevButton {
            get {
                return ResourceManager.GetString("PrevButton", resourceCulture);
            }
        }

        public static string PrevieousMonth {
            get {
                return ResourceManager.GetString("PrevieousMonth", resourceCulture);
            }
        }

        public static string PrevMonthCharges {
            get {
                return ResourceManager.GetString("PrevMonthCharges", resourceCulture);
            }
        }

        public static string PrevPeriod {
            get {
                return ResourceManager.GetString("PrevPeriod", resourceCulture);
            }
        }

        public static string PrevPeriodPlaceholder {
            get {
                return ResourceManager.GetString("PrevPeriodPlaceholder", resourceCulture);
            }
        }

        public static string Price {
            get {
                return ResourceManager.GetString("Price", resourceCulture);
            }
        }

        public static string PriceEmptyMsg {
            get {
                return ResourceManager.GetString("PriceEmptyMsg", resourceCulture);
            }
        }

        public static string PricePlaceholder {
            get {
                return ResourceManager.GetString("PricePlaceholder", resourceCulture);
            }
        }

        public static string PrimaryCallTariffication {
            get {
                return ResourceManager.GetString("PrimaryCallTariffication", resourceCulture);
            }
        }

        public static string PrimaryCallTarifficationDisabled {
            get {
                return ResourceManager.GetString("PrimaryCallTarifficationDisabled", resourceCulture);
            }
        }

        public static string PrimaryCallTarifficationNewCost {
            get {
                return ResourceManager.GetString("PrimaryCallTarifficationNewCost", resourceCulture);
            }
        }

        public static string PrivilegesСode {
            get {
                return ResourceManager.GetString("PrivilegesСode", resourceCulture);
            }
        }

        public static string PrivilegesСodePlaceholder {
            get {
                return ResourceManager.GetString("PrivilegesСodePlaceholder", resourceCulture);
            }
        }

        public static string ProcErrors {
            get {
                return ResourceManager.GetString("ProcErrors", resourceCulture);
            }
        }

        public static string ProcessdSubs {
            get {
                return ResourceManager.GetString("ProcessdSubs", resourceCulture);
            }
        }

        public static string Processed {
            get {
                return ResourceManager.GetString("Processed", resourceCulture);
            }
        }

        public static string ProcessingUseDNPlanes {
            get {
                return ResourceManager.GetString("ProcessingUseDNPlanes", resourceCulture);
            }
        }

        public static string Profile {
            get {
                return ResourceManager.GetString("Profile", resourceCulture);
            }
        }

        public static string ProfileConfiguredForPBX {
            get {
                return ResourceManager.GetString("ProfileConfiguredForPBX", resourceCulture);
            }
        }

        public static string ProfileName {
            get {
                return ResourceManager.GetString("ProfileName", resourceCulture);
            }
        }

        public static string Properties {
            get {
                return ResourceManager.GetString("Properties", resourceCulture);
            }
        }

        public static string Provider {
            get {
                return ResourceManager.GetString("Provider", resourceCulture);
            }
        }

        public static string ProviderAndEnterprize {
            get {
                return ResourceManager.GetString("ProviderAndEnterprize", resourceCulture);
            }
        }

        public static string ProviderCannotDeleteMsg {
            get {
                return ResourceManager.GetString("ProviderCannotDeleteMsg", resourceCulture);
            }
        }

        public static string ProviderCopyMsg {
            get {
                return ResourceManager.GetString("ProviderCopyMsg", resourceCulture);
            }
        }

        public static string ProviderDeleteMsg {
            get {
                return ResourceManager.GetString("ProviderDeleteMsg", resourceCulture);
            }
        }

        public static string ProviderDetalization {
            get {
                return ResourceManager.GetString("ProviderDetalization", resourceCulture);
            }
        }

        public static string ProviderExportMsg {
            get {
                return ResourceManager.GetString("ProviderExportMsg", resourceCulture);
            }
        }

        public static string ProviderExportTitle {
            get {
                return ResourceManager.GetString("ProviderExportTitle", resourceCulture);
            }
        }

        public static string ProviderMethod {
            get {
                return ResourceManager.GetString("ProviderMethod", resourceCulture);
            }
        }

        public static string ProviderNew {
            get {
                return ResourceManager.GetString("ProviderNew", resourceCulture);
            }
        }

        public static string ProviderOnly {
            get {
                return ResourceManager.GetString("ProviderOnly", resourceCulture);
            }
        }

        public static string ProviderRateModifierCustomRate {
            get {
                return ResourceManager.GetString("ProviderRateModifierCustomRate", resourceCulture);
            }
        }

        public static string ProviderRateModifierPerSecondsPart1 {
            get {
                return ResourceManager.GetString("ProviderRateModifierPerSecondsPart1", resourceCulture);
            }
        }

        public static string ProviderRateModifierPerSecondsPart2 {
            get {
                return ResourceManager.GetString("ProviderRateModifierPerSecondsPart2", resourceCulture);
            }
        }

        public static string ProviderRates {
            get {
                return ResourceManager.GetString("ProviderRates", resourceCulture);
            }
        }

        public static string ProviderRatesCleanButton {
            get {
                return ResourceManager.GetString("ProviderRatesCleanButton", resourceCulture);
            }
        }
        #endregion
    }
}
