namespace QuataRo.Tariscope.WebAdministration.Resources
{
    using System;
    
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    // Сей класс создан автоматически классом StronglyTypedResourceBuilder
    // с помощью такого средства, как ResGen или Visual Studio.
    // Чтобы добавить или удалить член, измените файл .ResX, а затем перезапустите ResGen
    // с параметром /str или перестройте свой проект VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public partial class Resource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resource() {
        }
        
        /// <summary>
        ///   Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("QuataRo.Tariscope.WebAdministration.Resources.Resource", typeof(Resource).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Перезаписывает свойство CurrentUICulture текущего потока для всех
        ///   обращений к ресурсу с помощью этого класса привязки ресурса со строгими типами.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        public static string _ {
            get {
                return ResourceManager.GetString("\\", resourceCulture);
            }
        }
        
        public static string AbnormalNotExist {
            get {
                return ResourceManager.GetString("AbnormalNotExist", resourceCulture);
            }
        }
        
        public static string AbnormalSubscribers {
            get {
                return ResourceManager.GetString("AbnormalSubscribers", resourceCulture);
            }
        }
        
        public static string AbonentA {
            get {
                return ResourceManager.GetString("AbonentA", resourceCulture);
            }
        }
        
        public static string AbonentB {
            get {
                return ResourceManager.GetString("AbonentB", resourceCulture);
            }
        }
        
        public static string AbonentCacheSize {
            get {
                return ResourceManager.GetString("AbonentCacheSize", resourceCulture);
            }
        }
        
        public static string AbonentDeactivated {
            get {
                return ResourceManager.GetString("AbonentDeactivated", resourceCulture);
            }
        }
        
        public static string AbonentInTariscope {
            get {
                return ResourceManager.GetString("AbonentInTariscope", resourceCulture);
            }
        }
        
        public static string AbonentMultiEditRateAttentions {
            get {
                return ResourceManager.GetString("AbonentMultiEditRateAttentions", resourceCulture);
            }
        }
        
        public static string Abonents {
            get {
                return ResourceManager.GetString("Abonents", resourceCulture);
            }
        }
        
        public static string AbonentsAdded {
            get {
                return ResourceManager.GetString("AbonentsAdded", resourceCulture);
            }
        }
        
        public static string AbonentsCount {
            get {
                return ResourceManager.GetString("AbonentsCount", resourceCulture);
            }
        }
        
        public static string AbonentServiceName {
            get {
                return ResourceManager.GetString("AbonentServiceName", resourceCulture);
            }
        }
        
        public static string AbonentServices {
            get {
                return ResourceManager.GetString("AbonentServices", resourceCulture);
            }
        }
        
        public static string About {
            get {
                return ResourceManager.GetString("About", resourceCulture);
            }
        }
        
        public static string AboutWidget {
            get {
                return ResourceManager.GetString("AboutWidget", resourceCulture);
            }
        }
        
        public static string AccessCode {
            get {
                return ResourceManager.GetString("AccessCode", resourceCulture);
            }
        }
        
        public static string AccessCodePlaceholder {
            get {
                return ResourceManager.GetString("AccessCodePlaceholder", resourceCulture);
            }
        }
        
        public static string AccessCodeProcessing {
            get {
                return ResourceManager.GetString("AccessCodeProcessing", resourceCulture);
            }
        }
        
        public static string AccessCodeProcessingApply {
            get {
                return ResourceManager.GetString("AccessCodeProcessingApply", resourceCulture);
            }
        }
        
        public static string AccessCodeProcessingNotFound {
            get {
                return ResourceManager.GetString("AccessCodeProcessingNotFound", resourceCulture);
            }
        }
        
        public static string AccessCodeRemoute {
            get {
                return ResourceManager.GetString("AccessCodeRemoute", resourceCulture);
            }
        }
        
        public static string AccessDenied {
            get {
                return ResourceManager.GetString("AccessDenied", resourceCulture);
            }
        }
        
        public static string AccessDeniedMsgPart1 {
            get {
                return ResourceManager.GetString("AccessDeniedMsgPart1", resourceCulture);
            }
        }
        
        public static string AccessDeniedMsgPart2 {
            get {
                return ResourceManager.GetString("AccessDeniedMsgPart2", resourceCulture);
            }
        }
        
        public static string AccessDeniedMsgPart3 {
            get {
                return ResourceManager.GetString("AccessDeniedMsgPart3", resourceCulture);
            }
        }
        
        public static string AccessMenuItems {
            get {
                return ResourceManager.GetString("AccessMenuItems", resourceCulture);
            }
        }
        
        public static string AccessTocommNodes {
            get {
                return ResourceManager.GetString("AccessTocommNodes", resourceCulture);
            }
        }
        
        public static string Account {
            get {
                return ResourceManager.GetString("Account", resourceCulture);
            }
        }
        
        public static string AccountActions {
            get {
                return ResourceManager.GetString("AccountActions", resourceCulture);
            }
        }
        
        public static string AccountActionsTitle {
            get {
                return ResourceManager.GetString("AccountActionsTitle", resourceCulture);
            }
        }
        
        public static string AccountCharge {
            get {
                return ResourceManager.GetString("AccountCharge", resourceCulture);
            }
        }
        
        public static string AccountHistoryDescription {
            get {
                return ResourceManager.GetString("AccountHistoryDescription", resourceCulture);
            }
        }
        
        public static string AccountID {
            get {
                return ResourceManager.GetString("AccountID", resourceCulture);
            }
        }
        
        public static string AccountIdassigned {
            get {
                return ResourceManager.GetString("AccountIdassigned", resourceCulture);
            }
        }
        
        public static string AccountIDPlaceholder {
            get {
                return ResourceManager.GetString("AccountIDPlaceholder", resourceCulture);
            }
        }
        
        public static string AccountLocked {
            get {
                return ResourceManager.GetString("AccountLocked", resourceCulture);
            }
        }
        
        public static string AccountLockedAdmin {
            get {
                return ResourceManager.GetString("AccountLockedAdmin", resourceCulture);
            }
        }
        
        public static string AccountPayment {
            get {
                return ResourceManager.GetString("AccountPayment", resourceCulture);
            }
        }
        
        public static string AccountPaymenttitle {
            get {
                return ResourceManager.GetString("AccountPaymenttitle", resourceCulture);
            }
        }
        
        public static string Accounts {
            get {
                return ResourceManager.GetString("Accounts", resourceCulture);
            }
        }
        
        public static string AccountsSummaryDescription {
            get {
                return ResourceManager.GetString("AccountsSummaryDescription", resourceCulture);
            }
        }
        
        public static string AccountSubscribers {
            get {
                return ResourceManager.GetString("AccountSubscribers", resourceCulture);
            }
        }
        
        public static string AccountSummary {
            get {
                return ResourceManager.GetString("AccountSummary", resourceCulture);
            }
        }
        
        public static string AccountSummaryTitle {
            get {
                return ResourceManager.GetString("AccountSummaryTitle", resourceCulture);
            }
        }
        
        public static string AccountTitle {
            get {
                return ResourceManager.GetString("AccountTitle", resourceCulture);
            }
        }
        
        public static string AccSummaryAccess {
            get {
                return ResourceManager.GetString("AccSummaryAccess", resourceCulture);
            }
        }
        
        public static string AccSummaryNoAccess {
            get {
                return ResourceManager.GetString("AccSummaryNoAccess", resourceCulture);
            }
        }
        
        public static string ActDir {
            get {
                return ResourceManager.GetString("ActDir", resourceCulture);
            }
        }
        
        public static string Action {
            get {
                return ResourceManager.GetString("Action", resourceCulture);
            }
        }
        
        public static string ActivationFileDesk {
            get {
                return ResourceManager.GetString("ActivationFileDesk", resourceCulture);
            }
        }
        
        public static string ActivationFileInfoPart1 {
            get {
                return ResourceManager.GetString("ActivationFileInfoPart1", resourceCulture);
            }
        }
        
        public static string ActivationFileInfoPart2 {
            get {
                return ResourceManager.GetString("ActivationFileInfoPart2", resourceCulture);
            }
        }
        
        public static string ActivationFileLocation {
            get {
                return ResourceManager.GetString("ActivationFileLocation", resourceCulture);
            }
        }
        
        public static string ActivationRequest {
            get {
                return ResourceManager.GetString("ActivationRequest", resourceCulture);
            }
        }
        
        public static string ActivationRequestDescription {
            get {
                return ResourceManager.GetString("ActivationRequestDescription", resourceCulture);
            }
        }
        
        public static string ActivationRequestError {
            get {
                return ResourceManager.GetString("ActivationRequestError", resourceCulture);
            }
        }
        
        public static string ActivationRequestSuccessfull {
            get {
                return ResourceManager.GetString("ActivationRequestSuccessfull", resourceCulture);
            }
        }
        
        public static string ActivationRequestTitle {
            get {
                return ResourceManager.GetString("ActivationRequestTitle", resourceCulture);
            }
        }
        
        public static string ActiveCalls {
            get {
                return ResourceManager.GetString("ActiveCalls", resourceCulture);
            }
        }
        
        public static string ActiveCallsNow {
            get {
                return ResourceManager.GetString("ActiveCallsNow", resourceCulture);
            }
        }
        
        public static string ActiveExtensions {
            get {
                return ResourceManager.GetString("ActiveExtensions", resourceCulture);
            }
        }
        
        public static string ActiveFrom {
            get {
                return ResourceManager.GetString("ActiveFrom", resourceCulture);
            }
        }
        
        public static string ActiveKey {
            get {
                return ResourceManager.GetString("ActiveKey", resourceCulture);
            }
        }
        
        public static string ActiveOnly {
            get {
                return ResourceManager.GetString("ActiveOnly", resourceCulture);
            }
        }
        
        public static string ActiveOnlyTitle {
            get {
                return ResourceManager.GetString("ActiveOnlyTitle", resourceCulture);
            }
        }
        
        public static string ActiveSubscribers {
            get {
                return ResourceManager.GetString("ActiveSubscribers", resourceCulture);
            }
        }
        
        public static string ActiveTo {
            get {
                return ResourceManager.GetString("ActiveTo", resourceCulture);
            }
        }
        
        public static string ActiveViewFilter {
            get {
                return ResourceManager.GetString("ActiveViewFilter", resourceCulture);
            }
        }
        
        public static string AdaptiveOperationInterval {
            get {
                return ResourceManager.GetString("AdaptiveOperationInterval", resourceCulture);
            }
        }
        
        public static string ADAttrAndValue {
            get {
                return ResourceManager.GetString("ADAttrAndValue", resourceCulture);
            }
        }
        
        public static string AdBlockDetected {
            get {
                return ResourceManager.GetString("AdBlockDetected", resourceCulture);
            }
        }
        
        public static string AdBlockMsgPart1 {
            get {
                return ResourceManager.GetString("AdBlockMsgPart1", resourceCulture);
            }
        }
        
        public static string AdBlockMsgPart2 {
            get {
                return ResourceManager.GetString("AdBlockMsgPart2", resourceCulture);
            }
        }
        
        public static string ADChnageDept {
            get {
                return ResourceManager.GetString("ADChnageDept", resourceCulture);
            }
        }
        
        public static string ADCON_AccountDisabled {
            get {
                return ResourceManager.GetString("ADCON_AccountDisabled", resourceCulture);
            }
        }
        
        public static string ADCON_AccountExpired {
            get {
                return ResourceManager.GetString("ADCON_AccountExpired", resourceCulture);
            }
        }
        
        public static string ADCON_AccountLocked {
            get {
                return ResourceManager.GetString("ADCON_AccountLocked", resourceCulture);
            }
        }
        
        public static string ADCON_InvalidCredentials {
            get {
                return ResourceManager.GetString("ADCON_InvalidCredentials", resourceCulture);
            }
        }
        
        public static string ADCON_LoginNotPermittedTime {
            get {
                return ResourceManager.GetString("ADCON_LoginNotPermittedTime", resourceCulture);
            }
        }
        
        public static string ADCON_LoginNotPermittedWorkstation {
            get {
                return ResourceManager.GetString("ADCON_LoginNotPermittedWorkstation", resourceCulture);
            }
        }
        
        public static string ADCON_NotFound {
            get {
                return ResourceManager.GetString("ADCON_NotFound", resourceCulture);
            }
        }
        
        public static string ADCON_PasswordExpired {
            get {
                return ResourceManager.GetString("ADCON_PasswordExpired", resourceCulture);
            }
        }
        
        public static string ADCON_ResetPasswordRequired {
            get {
                return ResourceManager.GetString("ADCON_ResetPasswordRequired", resourceCulture);
            }
        }
        
        public static string ADCON_Unknown {
            get {
                return ResourceManager.GetString("ADCON_Unknown", resourceCulture);
            }
        }
        
        public static string ADConnect {
            get {
                return ResourceManager.GetString("ADConnect", resourceCulture);
            }
        }
        
        public static string ADConnectionSuccess {
            get {
                return ResourceManager.GetString("ADConnectionSuccess", resourceCulture);
            }
        }
        
        public static string ADConnectToLDAP {
            get {
                return ResourceManager.GetString("ADConnectToLDAP", resourceCulture);
            }
        }
        
        public static string Add {
            get {
                return ResourceManager.GetString("Add", resourceCulture);
            }
        }
        
        public static string AddAll {
            get {
                return ResourceManager.GetString("AddAll", resourceCulture);
            }
        }
        
        public static string AddAttach {
            get {
                return ResourceManager.GetString("AddAttach", resourceCulture);
            }
        }
        
        public static string AddAttachBigMsg {
            get {
                return ResourceManager.GetString("AddAttachBigMsg", resourceCulture);
            }
        }
        
        public static string AddAttachDim {
            get {
                return ResourceManager.GetString("AddAttachDim", resourceCulture);
            }
        }
        
        public static string AddAttachMax {
            get {
                return ResourceManager.GetString("AddAttachMax", resourceCulture);
            }
        }
        
        public static string AddAttachName {
            get {
                return ResourceManager.GetString("AddAttachName", resourceCulture);
            }
        }
        
        public static string AddClass {
            get {
                return ResourceManager.GetString("AddClass", resourceCulture);
            }
        }
        
        public static string AddCR {
            get {
                return ResourceManager.GetString("AddCR", resourceCulture);
            }
        }
        
        public static string AddCrLfAfterEachPacket {
            get {
                return ResourceManager.GetString("AddCrLfAfterEachPacket", resourceCulture);
            }
        }
        
        public static string AddCustomService {
            get {
                return ResourceManager.GetString("AddCustomService", resourceCulture);
            }
        }
        
        public static string AddCustomServiceTitle {
            get {
                return ResourceManager.GetString("AddCustomServiceTitle", resourceCulture);
            }
        }
        
        public static string AddDefaultFieldSet {
            get {
                return ResourceManager.GetString("AddDefaultFieldSet", resourceCulture);
            }
        }
        
        public static string Added {
            get {
                return ResourceManager.GetString("Added", resourceCulture);
            }
        }
        
        public static string AddedCategories {
            get {
                return ResourceManager.GetString("AddedCategories", resourceCulture);
            }
        }
        
        public static string AddedNewObserver {
            get {
                return ResourceManager.GetString("AddedNewObserver", resourceCulture);
            }
        }
        
        public static string ADDeleteMsg {
            get {
                return ResourceManager.GetString("ADDeleteMsg", resourceCulture);
            }
        }
        
        public static string ADDepartment {
            get {
                return ResourceManager.GetString("ADDepartment", resourceCulture);
            }
        }
        
        public static string AddGroup {
            get {
                return ResourceManager.GetString("AddGroup", resourceCulture);
            }
        }
        
        public static string Adding {
            get {
                return ResourceManager.GetString("Adding", resourceCulture);
            }
        }
        
        public static string AdditionalDirections {
            get {
                return ResourceManager.GetString("AdditionalDirections", resourceCulture);
            }
        }
        
        public static string AdditionalDirectionsPlaceholder {
            get {
                return ResourceManager.GetString("AdditionalDirectionsPlaceholder", resourceCulture);
            }
        }
        
        public static string AdditionalFields {
            get {
                return ResourceManager.GetString("AdditionalFields", resourceCulture);
            }
        }
        
        public static string AdditionalImportOptions {
            get {
                return ResourceManager.GetString("AdditionalImportOptions", resourceCulture);
            }
        }
        
        public static string AdditionallyTitle {
            get {
                return ResourceManager.GetString("AdditionallyTitle", resourceCulture);
            }
        }
        
        public static string AdditionalMailing {
            get {
                return ResourceManager.GetString("AdditionalMailing", resourceCulture);
            }
        }
        
        public static string AdditionalMailingDescription {
            get {
                return ResourceManager.GetString("AdditionalMailingDescription", resourceCulture);
            }
        }
        
        public static string AdditionalOptionsTitle {
            get {
                return ResourceManager.GetString("AdditionalOptionsTitle", resourceCulture);
            }
        }
        
        public static string AddModifier {
            get {
                return ResourceManager.GetString("AddModifier", resourceCulture);
            }
        }
        
        public static string AddNewRatePlan {
            get {
                return ResourceManager.GetString("AddNewRatePlan", resourceCulture);
            }
        }
        
        public static string AddNewRatePlanDescription {
            get {
                return ResourceManager.GetString("AddNewRatePlanDescription", resourceCulture);
            }
        }
        
        public static string ADDNPlane {
            get {
                return ResourceManager.GetString("ADDNPlane", resourceCulture);
            }
        }
        
        public static string AddPayment {
            get {
                return ResourceManager.GetString("AddPayment", resourceCulture);
            }
        }
        
        public static string AddPayments {
            get {
                return ResourceManager.GetString("AddPayments", resourceCulture);
            }
        }
        
        public static string AddPaymentTitle {
            get {
                return ResourceManager.GetString("AddPaymentTitle", resourceCulture);
            }
        }
        
        public static string Address {
            get {
                return ResourceManager.GetString("Address", resourceCulture);
            }
        }
        
        public static string Addresses {
            get {
                return ResourceManager.GetString("Addresses", resourceCulture);
            }
        }
        
        public static string AddressPlceholder {
            get {
                return ResourceManager.GetString("AddressPlceholder", resourceCulture);
            }
        }
        
        public static string AddressSecondary {
            get {
                return ResourceManager.GetString("AddressSecondary", resourceCulture);
            }
        }
        
        public static string AddSubscriber {
            get {
                return ResourceManager.GetString("AddSubscriber", resourceCulture);
            }
        }
        
        public static string AddSureTaxServices {
            get {
                return ResourceManager.GetString("AddSureTaxServices", resourceCulture);
            }
        }
        
        public static string AddToPhoneBook {
            get {
                return ResourceManager.GetString("AddToPhoneBook", resourceCulture);
            }
        }
        
        public static string AddWidget {
            get {
                return ResourceManager.GetString("AddWidget", resourceCulture);
            }
        }
        
        public static string ADImportCompleted {
            get {
                return ResourceManager.GetString("ADImportCompleted", resourceCulture);
            }
        }
        
        public static string ADImportFrom {
            get {
                return ResourceManager.GetString("ADImportFrom", resourceCulture);
            }
        }
        
        public static string ADImportSubsMsg {
            get {
                return ResourceManager.GetString("ADImportSubsMsg", resourceCulture);
            }
        }
        
        public static string ADImportTitle {
            get {
                return ResourceManager.GetString("ADImportTitle", resourceCulture);
            }
        }
        
        public static string ADJobProfileNotSelected {
            get {
                return ResourceManager.GetString("ADJobProfileNotSelected", resourceCulture);
            }
        }
        
        public static string ADLDAPServer {
            get {
                return ResourceManager.GetString("ADLDAPServer", resourceCulture);
            }
        }
        
        public static string AdminEmail {
            get {
                return ResourceManager.GetString("AdminEmail", resourceCulture);
            }
        }
        
        public static string AdminEmailPlaceholder {
            get {
                return ResourceManager.GetString("AdminEmailPlaceholder", resourceCulture);
            }
        }
        
        public static string AdminName {
            get {
                return ResourceManager.GetString("AdminName", resourceCulture);
            }
        }
        
        public static string ADNewProfile {
            get {
                return ResourceManager.GetString("ADNewProfile", resourceCulture);
            }
        }
        
        public static string ADNewProfileTitle {
            get {
                return ResourceManager.GetString("ADNewProfileTitle", resourceCulture);
            }
        }
        
        public static string ADPassword {
            get {
                return ResourceManager.GetString("ADPassword", resourceCulture);
            }
        }
        
        public static string ADPasswordPlaceholder {
            get {
                return ResourceManager.GetString("ADPasswordPlaceholder", resourceCulture);
            }
        }
        
        public static string ADPlane {
            get {
                return ResourceManager.GetString("ADPlane", resourceCulture);
            }
        }
        
        public static string ADProfileEditingTitle {
            get {
                return ResourceManager.GetString("ADProfileEditingTitle", resourceCulture);
            }
        }
        
        public static string ADProfileName {
            get {
                return ResourceManager.GetString("ADProfileName", resourceCulture);
            }
        }
        
        public static string ADProfileNamePlaceholder {
            get {
                return ResourceManager.GetString("ADProfileNamePlaceholder", resourceCulture);
            }
        }
        
        public static string ADRootDN {
            get {
                return ResourceManager.GetString("ADRootDN", resourceCulture);
            }
        }
        
        public static string ADRootDNPlcaholder {
            get {
                return ResourceManager.GetString("ADRootDNPlcaholder", resourceCulture);
            }
        }
        
        public static string ADRootEntries {
            get {
                return ResourceManager.GetString("ADRootEntries", resourceCulture);
            }
        }
        
        public static string ADSavePassword {
            get {
                return ResourceManager.GetString("ADSavePassword", resourceCulture);
            }
        }
        
        public static string ADSaveProfile {
            get {
                return ResourceManager.GetString("ADSaveProfile", resourceCulture);
            }
        }
        
        public static string ADSelectDepartment {
            get {
                return ResourceManager.GetString("ADSelectDepartment", resourceCulture);
            }
        }
        
        public static string ADSelectRootElements {
            get {
                return ResourceManager.GetString("ADSelectRootElements", resourceCulture);
            }
        }
        
        public static string ADServer {
            get {
                return ResourceManager.GetString("ADServer", resourceCulture);
            }
        }
        
        public static string ADServerPlcaholder {
            get {
                return ResourceManager.GetString("ADServerPlcaholder", resourceCulture);
            }
        }
        
        public static string ADSkipDefADC {
            get {
                return ResourceManager.GetString("ADSkipDefADC", resourceCulture);
            }
        }
        
        public static string ADSkipWDNPlane {
            get {
                return ResourceManager.GetString("ADSkipWDNPlane", resourceCulture);
            }
        }
        
        public static string ADSkipWExtension {
            get {
                return ResourceManager.GetString("ADSkipWExtension", resourceCulture);
            }
        }
        
        public static string ADStartImport {
            get {
                return ResourceManager.GetString("ADStartImport", resourceCulture);
            }
        }
        
        public static string ADStep {
            get {
                return ResourceManager.GetString("ADStep", resourceCulture);
            }
        }
        
        public static string ADStep1Subtitle {
            get {
                return ResourceManager.GetString("ADStep1Subtitle", resourceCulture);
            }
        }
        
        public static string ADStep2Subtitle {
            get {
                return ResourceManager.GetString("ADStep2Subtitle", resourceCulture);
            }
        }
        
        public static string ADStep3Subtitle {
            get {
                return ResourceManager.GetString("ADStep3Subtitle", resourceCulture);
            }
        }
        
        public static string ADStep4Subtitle {
            get {
                return ResourceManager.GetString("ADStep4Subtitle", resourceCulture);
            }
        }
        
        public static string ADSummary {
            get {
                return ResourceManager.GetString("ADSummary", resourceCulture);
            }
        }
        
        public static string ADUpdateOnly {
            get {
                return ResourceManager.GetString("ADUpdateOnly", resourceCulture);
            }
        }
        
        public static string ADUserName {
            get {
                return ResourceManager.GetString("ADUserName", resourceCulture);
            }
        }
        
        public static string ADUserNamePlaceholder {
            get {
                return ResourceManager.GetString("ADUserNamePlaceholder", resourceCulture);
            }
        }
        
        public static string AdvancedSettings {
            get {
                return ResourceManager.GetString("AdvancedSettings", resourceCulture);
            }
        }
        
        public static string AdvancedSettingsPBX {
            get {
                return ResourceManager.GetString("AdvancedSettingsPBX", resourceCulture);
            }
        }
        
        public static string AdvancedSettingsPBXExport {
            get {
                return ResourceManager.GetString("AdvancedSettingsPBXExport", resourceCulture);
            }
        }
        
        public static string AdvancedSettingsPBXImport {
            get {
                return ResourceManager.GetString("AdvancedSettingsPBXImport", resourceCulture);
            }
        }
        
        public static string AdvancedSettingsSaved {
            get {
                return ResourceManager.GetString("AdvancedSettingsSaved", resourceCulture);
            }
        }
        
        public static string AdvanceDurationInfo {
            get {
                return ResourceManager.GetString("AdvanceDurationInfo", resourceCulture);
            }
        }
        
        public static string AdvancedView {
            get {
                return ResourceManager.GetString("AdvancedView", resourceCulture);
            }
        }
        
        public static string AggregateAddresses {
            get {
                return ResourceManager.GetString("AggregateAddresses", resourceCulture);
            }
        }
        
        public static string AggregatePorts {
            get {
                return ResourceManager.GetString("AggregatePorts", resourceCulture);
            }
        }
        
        public static string AggregateProtocols {
            get {
                return ResourceManager.GetString("AggregateProtocols", resourceCulture);
            }
        }
        
        public static string AggregateTime {
            get {
                return ResourceManager.GetString("AggregateTime", resourceCulture);
            }
        }
        
        public static string AggregateTime_10Minutes {
            get {
                return ResourceManager.GetString("AggregateTime_10Minutes", resourceCulture);
            }
        }
        
        public static string AggregateTime_Daty {
            get {
                return ResourceManager.GetString("AggregateTime_Daty", resourceCulture);
            }
        }
        
        public static string AggregateTime_Hour {
            get {
                return ResourceManager.GetString("AggregateTime_Hour", resourceCulture);
            }
        }
        
        public static string AggregateTime_Minute {
            get {
                return ResourceManager.GetString("AggregateTime_Minute", resourceCulture);
            }
        }
        
        public static string AggregateTime_Second {
            get {
                return ResourceManager.GetString("AggregateTime_Second", resourceCulture);
            }
        }
        
        public static string AgressiveUnanswered {
            get {
                return ResourceManager.GetString("AgressiveUnanswered", resourceCulture);
            }
        }
        
        public static string AIRightDesc {
            get {
                return ResourceManager.GetString("AIRightDesc", resourceCulture);
            }
        }
        
        public static string AIRightTitle {
            get {
                return ResourceManager.GetString("AIRightTitle", resourceCulture);
            }
        }
        
        public static string All {
            get {
                return ResourceManager.GetString("All", resourceCulture);
            }
        }
        
        public static string AllCategories {
            get {
                return ResourceManager.GetString("AllCategories", resourceCulture);
            }
        }
        
        public static string AllClasses {
            get {
                return ResourceManager.GetString("AllClasses", resourceCulture);
            }
        }
        
        public static string AllGateways {
            get {
                return ResourceManager.GetString("AllGateways", resourceCulture);
            }
        }
        
        public static string AllowAllNodes {
            get {
                return ResourceManager.GetString("AllowAllNodes", resourceCulture);
            }
        }
        
        public static string AllowedCategories {
            get {
                return ResourceManager.GetString("AllowedCategories", resourceCulture);
            }
        }
        
        public static string AllowedCategoriesPlaceholder {
            get {
                return ResourceManager.GetString("AllowedCategoriesPlaceholder", resourceCulture);
            }
        }
        
        public static string AllowFraudlenCallsCategory {
            get {
                return ResourceManager.GetString("AllowFraudlenCallsCategory", resourceCulture);
            }
        }
        
        public static string AllPbxNodes {
            get {
                return ResourceManager.GetString("AllPbxNodes", resourceCulture);
            }
        }
        
        public static string AllPlans {
            get {
                return ResourceManager.GetString("AllPlans", resourceCulture);
            }
        }
        
        public static string AllReports {
            get {
                return ResourceManager.GetString("AllReports", resourceCulture);
            }
        }
        
        public static string AllRightsReserved {
            get {
                return ResourceManager.GetString("AllRightsReserved", resourceCulture);
            }
        }
        
        public static string AllRoutes {
            get {
                return ResourceManager.GetString("AllRoutes", resourceCulture);
            }
        }
        
        public static string AllServiceLaunchedSuccess {
            get {
                return ResourceManager.GetString("AllServiceLaunchedSuccess", resourceCulture);
            }
        }
        
        public static string AllServiceStoppedSuccess {
            get {
                return ResourceManager.GetString("AllServiceStoppedSuccess", resourceCulture);
            }
        }
        
        public static string Amount {
            get {
                return ResourceManager.GetString("Amount", resourceCulture);
            }
        }
        
        public static string AmountPlaceholder {
            get {
                return ResourceManager.GetString("AmountPlaceholder", resourceCulture);
            }
        }
        
        public static string AnalysationDirections {
            get {
                return ResourceManager.GetString("AnalysationDirections", resourceCulture);
            }
        }
        
        public static string AnalyzePBXSeparately {
            get {
                return ResourceManager.GetString("AnalyzePBXSeparately", resourceCulture);
            }
        }
        
        public static string Answered {
            get {
                return ResourceManager.GetString("Answered", resourceCulture);
            }
        }
        
        public static string Any {
            get {
                return ResourceManager.GetString("Any", resourceCulture);
            }
        }
        
        public static string ApiDescription {
            get {
                return ResourceManager.GetString("ApiDescription", resourceCulture);
            }
        }
        
        public static string APIDescriptionPart1 {
            get {
                return ResourceManager.GetString("APIDescriptionPart1", resourceCulture);
            }
        }
        
        public static string APIDescriptionPart2 {
            get {
                return ResourceManager.GetString("APIDescriptionPart2", resourceCulture);
            }
        }
        
        public static string APIDescriptionPart3 {
            get {
                return ResourceManager.GetString("APIDescriptionPart3", resourceCulture);
            }
        }
        
        public static string APILink {
            get {
                return ResourceManager.GetString("APILink", resourceCulture);
            }
        }
        
        public static string APILinkPlaceholder {
            get {
                return ResourceManager.GetString("APILinkPlaceholder", resourceCulture);
            }
        }
        
        public static string ApiUserAlreadyExist {
            get {
                return ResourceManager.GetString("ApiUserAlreadyExist", resourceCulture);
            }
        }
        
        public static string APIUsers {
            get {
                return ResourceManager.GetString("APIUsers", resourceCulture);
            }
        }
        
        public static string AppendAddresses {
            get {
                return ResourceManager.GetString("AppendAddresses", resourceCulture);
            }
        }
        
        public static string Apply {
            get {
                return ResourceManager.GetString("Apply", resourceCulture);
            }
        }
        
        public static string ApplyAnExistingKey {
            get {
                return ResourceManager.GetString("ApplyAnExistingKey", resourceCulture);
            }
        }
        
        public static string ApplyAnExistingKeyDescription {
            get {
                return ResourceManager.GetString("ApplyAnExistingKeyDescription", resourceCulture);
            }
        }
        
        public static string ApplyToSubcodes {
            get {
                return ResourceManager.GetString("ApplyToSubcodes", resourceCulture);
            }
        }
        
        public static string Archive {
            get {
                return ResourceManager.GetString("Archive", resourceCulture);
            }
        }
        
        public static string ArchiveIssueError {
            get {
                return ResourceManager.GetString("ArchiveIssueError", resourceCulture);
            }
        }
        
        public static string ArchiveIssueMsg {
            get {
                return ResourceManager.GetString("ArchiveIssueMsg", resourceCulture);
            }
        }
        
        public static string Area {
            get {
                return ResourceManager.GetString("Area", resourceCulture);
            }
        }
        
        public static string AreaCode {
            get {
                return ResourceManager.GetString("AreaCode", resourceCulture);
            }
        }
        
        public static string AreaCodePlaceholder {
            get {
                return ResourceManager.GetString("AreaCodePlaceholder", resourceCulture);
            }
        }
        
        public static string AreaPlaceholder {
            get {
                return ResourceManager.GetString("AreaPlaceholder", resourceCulture);
            }
        }
        
        public static string AreYouReallyWantChangeLimitingStatus {
            get {
                return ResourceManager.GetString("AreYouReallyWantChangeLimitingStatus", resourceCulture);
            }
        }
        
        public static string Arguments {
            get {
                return ResourceManager.GetString("Arguments", resourceCulture);
            }
        }
        
        public static string AsteriskAMI {
            get {
                return ResourceManager.GetString("AsteriskAMI", resourceCulture);
            }
        }
        
        public static string AtAlX0 {
            get {
                return ResourceManager.GetString("AtAlX0", resourceCulture);
            }
        }
    }
}
