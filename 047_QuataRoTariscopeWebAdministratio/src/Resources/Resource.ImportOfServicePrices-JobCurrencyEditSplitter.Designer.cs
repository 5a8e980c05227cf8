namespace QuataRo.Tariscope.WebAdministration.Resources {
    using System;
    
    
    public partial class Resource {

        /// <summary>
        ///   Looks up a localized string similar to Prices Import.
        /// </summary>
        public static string ImportOfServicePrices {
            get {
                return ResourceManager.GetString("ImportOfServicePrices", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Press „Complete import“ to finish import process..
        /// </summary>
        public static string ImportOneTimeServiceLastStep {
            get {
                return ResourceManager.GetString("ImportOneTimeServiceLastStep", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to On-line.
        /// </summary>
        public static string ImportOnline {
            get {
                return ResourceManager.GetString("ImportOnline", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Only codes.
        /// </summary>
        public static string ImportOnlyCodes {
            get {
                return ResourceManager.GetString("ImportOnlyCodes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import options.
        /// </summary>
        public static string ImportOptions {
            get {
                return ResourceManager.GetString("ImportOptions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Payments import.
        /// </summary>
        public static string ImportPayments {
            get {
                return ResourceManager.GetString("ImportPayments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to To complete the import click the Complete payment import.
        /// </summary>
        public static string ImportPaymentsCompleteStepDesc {
            get {
                return ResourceManager.GetString("ImportPaymentsCompleteStepDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import mode.
        /// </summary>
        public static string ImportPaymentsStep1Desc {
            get {
                return ResourceManager.GetString("ImportPaymentsStep1Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to It is necessary to import configuration into PbX values.
        /// </summary>
        public static string ImportPBXConfigMsg {
            get {
                return ResourceManager.GetString("ImportPBXConfigMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Planes Data import.
        /// </summary>
        public static string ImportPlanes {
            get {
                return ResourceManager.GetString("ImportPlanes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import profile.
        /// </summary>
        public static string ImportProfile {
            get {
                return ResourceManager.GetString("ImportProfile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Provider origin country.
        /// </summary>
        public static string ImportProviderCountry {
            get {
                return ResourceManager.GetString("ImportProviderCountry", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Provider language.
        /// </summary>
        public static string ImportProviderLanguage {
            get {
                return ResourceManager.GetString("ImportProviderLanguage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Providers update.
        /// </summary>
        public static string ImportProviderUpdate {
            get {
                return ResourceManager.GetString("ImportProviderUpdate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Radio code.
        /// </summary>
        public static string ImportRadioCode {
            get {
                return ResourceManager.GetString("ImportRadioCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Must match.
        /// </summary>
        public static string ImportRadioDescMatch {
            get {
                return ResourceManager.GetString("ImportRadioDescMatch", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Similar.
        /// </summary>
        public static string ImportRadioDescSimilar {
            get {
                return ResourceManager.GetString("ImportRadioDescSimilar", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Whole row.
        /// </summary>
        public static string ImportRadioEveryRow {
            get {
                return ResourceManager.GetString("ImportRadioEveryRow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rates.
        /// </summary>
        public static string ImportRatesAdded {
            get {
                return ResourceManager.GetString("ImportRatesAdded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select what types of items need to be imported..
        /// </summary>
        public static string ImportRootMsg {
            get {
                return ResourceManager.GetString("ImportRootMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import.
        /// </summary>
        public static string ImportRootTitle {
            get {
                return ResourceManager.GetString("ImportRootTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Source data.
        /// </summary>
        public static string ImportSourceData {
            get {
                return ResourceManager.GetString("ImportSourceData", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Subscriber list.
        /// </summary>
        public static string ImportSubscribers {
            get {
                return ResourceManager.GetString("ImportSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import successfully completed..
        /// </summary>
        public static string ImportSuccessMessage {
            get {
                return ResourceManager.GetString("ImportSuccessMessage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Table.
        /// </summary>
        public static string ImportTable {
            get {
                return ResourceManager.GetString("ImportTable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please wait, this may take so long time..
        /// </summary>
        public static string ImportWaitMsg {
            get {
                return ResourceManager.GetString("ImportWaitMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Automatic device selection and content based on previously used test mask (based on measurement folders).
        /// </summary>
        public static string ImportWizardAutoDeviceSelect {
            get {
                return ResourceManager.GetString("ImportWizardAutoDeviceSelect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select what types of items need to be imported..
        /// </summary>
        public static string ImportWizardMsgTab1 {
            get {
                return ResourceManager.GetString("ImportWizardMsgTab1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select source data for every type of item..
        /// </summary>
        public static string ImportWizardMsgTab2 {
            get {
                return ResourceManager.GetString("ImportWizardMsgTab2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please set import options for every type of item..
        /// </summary>
        public static string ImportWizardMsgTab3 {
            get {
                return ResourceManager.GetString("ImportWizardMsgTab3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select applicable import profile..
        /// </summary>
        public static string ImportWizardMsgTab4 {
            get {
                return ResourceManager.GetString("ImportWizardMsgTab4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import items..
        /// </summary>
        public static string ImportWizardMsgTab5 {
            get {
                return ResourceManager.GetString("ImportWizardMsgTab5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please wait, the import is in progress..
        /// </summary>
        public static string ImportWizardMsgTab6 {
            get {
                return ResourceManager.GetString("ImportWizardMsgTab6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import wizard.
        /// </summary>
        public static string ImportWizardTitle {
            get {
                return ResourceManager.GetString("ImportWizardTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Item types.
        /// </summary>
        public static string ImportWizardTitleTab1 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Source data setup.
        /// </summary>
        public static string ImportWizardTitleTab2 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Options setup.
        /// </summary>
        public static string ImportWizardTitleTab3 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select profile.
        /// </summary>
        public static string ImportWizardTitleTab4 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Data import.
        /// </summary>
        public static string ImportWizardTitleTab5 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import in progress..
        /// </summary>
        public static string ImportWizardTitleTab6 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Completing the import.
        /// </summary>
        public static string ImportWizardTitleTab7 {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Importing has ended with errors!.
        /// </summary>
        public static string ImportWizardTitleTab7_Error {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab7_Error", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Import is in progress..
        /// </summary>
        public static string ImportWizardTitleTab7_InProgress {
            get {
                return ResourceManager.GetString("ImportWizardTitleTab7_InProgress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Inactive.
        /// </summary>
        public static string Inactive {
            get {
                return ResourceManager.GetString("Inactive", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Include country names.
        /// </summary>
        public static string IncludeCountryNames {
            get {
                return ResourceManager.GetString("IncludeCountryNames", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Included tasks.
        /// </summary>
        public static string IncludedTasks {
            get {
                return ResourceManager.GetString("IncludedTasks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Include providers.
        /// </summary>
        public static string IncludeProviders {
            get {
                return ResourceManager.GetString("IncludeProviders", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Include subdepartments content.
        /// </summary>
        public static string IncludeSubdepartments {
            get {
                return ResourceManager.GetString("IncludeSubdepartments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Income.
        /// </summary>
        public static string IncomingDirection {
            get {
                return ResourceManager.GetString("IncomingDirection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Incoming.
        /// </summary>
        public static string IncomingDirection2 {
            get {
                return ResourceManager.GetString("IncomingDirection2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invalid email address..
        /// </summary>
        public static string IncorrectEmail {
            get {
                return ResourceManager.GetString("IncorrectEmail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Incease of SQL load.
        /// </summary>
        public static string IncreasesSQLLoad {
            get {
                return ResourceManager.GetString("IncreasesSQLLoad", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Inctance name.
        /// </summary>
        public static string InctanceName {
            get {
                return ResourceManager.GetString("InctanceName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to in current window.
        /// </summary>
        public static string InCurrentWindow {
            get {
                return ResourceManager.GetString("InCurrentWindow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Summation route.
        /// </summary>
        public static string IndependentChain {
            get {
                return ResourceManager.GetString("IndependentChain", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Summation route for return.
        /// </summary>
        public static string IndependentChainFeedback {
            get {
                return ResourceManager.GetString("IndependentChainFeedback", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Assign individual service cost.
        /// </summary>
        public static string IndividualCostAssign {
            get {
                return ResourceManager.GetString("IndividualCostAssign", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do not assign individual service cost.
        /// </summary>
        public static string IndividualCostNotAssign {
            get {
                return ResourceManager.GetString("IndividualCostNotAssign", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Info.
        /// </summary>
        public static string Info {
            get {
                return ResourceManager.GetString("Info", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Information.
        /// </summary>
        public static string Information {
            get {
                return ResourceManager.GetString("Information", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Factor of source currency.
        /// </summary>
        public static string InformationPlaceholder {
            get {
                return ResourceManager.GetString("InformationPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Initial balance.
        /// </summary>
        public static string InitialBalance {
            get {
                return ResourceManager.GetString("InitialBalance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tariscope Initialization.
        /// </summary>
        public static string Initialization {
            get {
                return ResourceManager.GetString("Initialization", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to in new window.
        /// </summary>
        public static string InNewWindow {
            get {
                return ResourceManager.GetString("InNewWindow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Input payment.
        /// </summary>
        public static string InputPayment {
            get {
                return ResourceManager.GetString("InputPayment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Input total amount.
        /// </summary>
        public static string InputTotalAmount {
            get {
                return ResourceManager.GetString("InputTotalAmount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Install.
        /// </summary>
        public static string Install {
            get {
                return ResourceManager.GetString("Install", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Setup and start all workers.
        /// </summary>
        public static string InstallStartAll {
            get {
                return ResourceManager.GetString("InstallStartAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Integration configuration.
        /// </summary>
        public static string IntegrationConfiguration {
            get {
                return ResourceManager.GetString("IntegrationConfiguration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Integration Name.
        /// </summary>
        public static string IntegrationName {
            get {
                return ResourceManager.GetString("IntegrationName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Integrations.
        /// </summary>
        public static string Integrations {
            get {
                return ResourceManager.GetString("Integrations", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Intercity code.
        /// </summary>
        public static string IntercityCode {
            get {
                return ResourceManager.GetString("IntercityCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to By selecting the required actions, an automatic email notification can be set up. The email address is entered on the Settings tab of the user account and must be entered for all users of the system..
        /// </summary>
        public static string InternalAlertAdvicePart1 {
            get {
                return ResourceManager.GetString("InternalAlertAdvicePart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to By checking the option, the tariff will be implemented in your settings..
        /// </summary>
        public static string InternalAlertAdvicePart2 {
            get {
                return ResourceManager.GetString("InternalAlertAdvicePart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Signalize payment.
        /// </summary>
        public static string InternalAlertAdvicePart3 {
            get {
                return ResourceManager.GetString("InternalAlertAdvicePart3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to TCX,first it is necssary to specify conditions of notification delivery &lt;a id="emaillink"&gt;in email settings&lt;/a&gt;..
        /// </summary>
        public static string InternalAlertAdvicePart4 {
            get {
                return ResourceManager.GetString("InternalAlertAdvicePart4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rate of internal calls.
        /// </summary>
        public static string InternalCallsRate {
            get {
                return ResourceManager.GetString("InternalCallsRate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Internal server error: {0}.
        /// </summary>
        public static string InternalError {
            get {
                return ResourceManager.GetString("InternalError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please let us know about your problem. Help us by providing the following details:.
        /// </summary>
        public static string InternalErrorMessagePart1 {
            get {
                return ResourceManager.GetString("InternalErrorMessagePart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to What were you trying to do?.
        /// </summary>
        public static string InternalErrorMessagePart2 {
            get {
                return ResourceManager.GetString("InternalErrorMessagePart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Exact steps necessary to produce the error message.
        /// </summary>
        public static string InternalErrorMessagePart3 {
            get {
                return ResourceManager.GetString("InternalErrorMessagePart3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Internal Exchange.
        /// </summary>
        public static string InternalExchnage {
            get {
                return ResourceManager.GetString("InternalExchnage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Internal exchange, number import wizard, audio setingss etc.
        /// </summary>
        public static string InternalExchnageDesc {
            get {
                return ResourceManager.GetString("InternalExchnageDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Internal extension.
        /// </summary>
        public static string InternalPhones {
            get {
                return ResourceManager.GetString("InternalPhones", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to International code.
        /// </summary>
        public static string InternationalCode {
            get {
                return ResourceManager.GetString("InternationalCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Intarnational code.
        /// </summary>
        public static string InternationalCodePlcaholder {
            get {
                return ResourceManager.GetString("InternationalCodePlcaholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interrupt.
        /// </summary>
        public static string Interrupt {
            get {
                return ResourceManager.GetString("Interrupt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do you want to stop the import?.
        /// </summary>
        public static string InterrupWizardDetails {
            get {
                return ResourceManager.GetString("InterrupWizardDetails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interrupt wizard?.
        /// </summary>
        public static string InterrupWizardMsg {
            get {
                return ResourceManager.GetString("InterrupWizardMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Intervals (in minutes).
        /// </summary>
        public static string Interval {
            get {
                return ResourceManager.GetString("Interval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interval (in minutes).
        /// </summary>
        public static string IntervalMin {
            get {
                return ResourceManager.GetString("IntervalMin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interval in minutes.
        /// </summary>
        public static string IntervalMinPlaceholder {
            get {
                return ResourceManager.GetString("IntervalMinPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Intervals.
        /// </summary>
        public static string IntervalPlaceholder {
            get {
                return ResourceManager.GetString("IntervalPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Intervals are different for each day. 
        /// </summary>
        public static string IntervalsDifferent {
            get {
                return ResourceManager.GetString("IntervalsDifferent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interval (in seconds).
        /// </summary>
        public static string IntervalSec {
            get {
                return ResourceManager.GetString("IntervalSec", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interval in seconds.
        /// </summary>
        public static string IntervalSecPlaceholder {
            get {
                return ResourceManager.GetString("IntervalSecPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please check the format of ipv4 or ipv6..
        /// </summary>
        public static string InvalidIP {
            get {
                return ResourceManager.GetString("InvalidIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invalid key.
        /// </summary>
        public static string InvalidKey {
            get {
                return ResourceManager.GetString("InvalidKey", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Your installation requires an upgrade..
        /// </summary>
        public static string InvalidKeyMsg1 {
            get {
                return ResourceManager.GetString("InvalidKeyMsg1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to License key invalid or expired. Please contact support to receive it..
        /// </summary>
        public static string InvalidKeyMsg2 {
            get {
                return ResourceManager.GetString("InvalidKeyMsg2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invalid login.
        /// </summary>
        public static string InvalidLogin {
            get {
                return ResourceManager.GetString("InvalidLogin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invalid attempt to log in {0} Try ({1}/{2}).
        /// </summary>
        public static string InvalidLoginAtempt {
            get {
                return ResourceManager.GetString("InvalidLoginAtempt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invert currency.
        /// </summary>
        public static string InvertCurrency {
            get {
                return ResourceManager.GetString("InvertCurrency", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invert source and destination.
        /// </summary>
        public static string InvertSrcDest {
            get {
                return ResourceManager.GetString("InvertSrcDest", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invoice date.
        /// </summary>
        public static string InvoiceDate {
            get {
                return ResourceManager.GetString("InvoiceDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invoice number.
        /// </summary>
        public static string InvoiceNumber {
            get {
                return ResourceManager.GetString("InvoiceNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Invoice data cleared.
        /// </summary>
        public static string InvoicesCleared {
            get {
                return ResourceManager.GetString("InvoicesCleared", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP Address.
        /// </summary>
        public static string IPAddress {
            get {
                return ResourceManager.GetString("IPAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP address of trusted network.
        /// </summary>
        public static string IPAddressLogins {
            get {
                return ResourceManager.GetString("IPAddressLogins", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP address.
        /// </summary>
        public static string IPAddressPlaceholder {
            get {
                return ResourceManager.GetString("IPAddressPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks to be observed for the given time period. Inactive IPs can be restricted at any time..
        /// </summary>
        public static string IPAdvice {
            get {
                return ResourceManager.GetString("IPAdvice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP for selected month.
        /// </summary>
        public static string IPForSelectedMonth {
            get {
                return ResourceManager.GetString("IPForSelectedMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt;Typical named addresses:&lt;/p&gt;
        ///&lt;ul&gt;        
        ///&lt;li&gt;68.x.x.x Reserved for future use.  &lt;/li&gt;
        ///&lt;li&gt;127.0.0.1 Localhost. Matches only the host itself. &lt;/li&gt;
        ///&lt;li&gt;127.x.x.x Network for communication inside the host..  &lt;/li&gt;
        ///&lt;li&gt;169.254.x.x Link-local addresses between hosts..  &lt;/li&gt;
        ///&lt;li&gt;7.0.0.0 - 127.255.255.255 Class A, Network for large internal public networks.  &lt;/li&gt;
        ///&lt;li&gt;128.0.0.0 - 191.255.255.255 Class B, Network for large internal global networks..  &lt;/li&gt;
        ///&lt;li&gt;192.0.0.0 - 223.255.255.255 Class C, Network for small public internal networks.  &lt;/li&gt;
        ///&lt;li&gt;224. [rest of string was truncated]&quot;;.
        /// </summary>
        public static string IPMatchFormat {
            get {
                return ResourceManager.GetString("IPMatchFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP Networks.
        /// </summary>
        public static string IPNEtworks {
            get {
                return ResourceManager.GetString("IPNEtworks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do you really want to delete selected networks?.
        /// </summary>
        public static string IPNEtworksDeleteMsg {
            get {
                return ResourceManager.GetString("IPNEtworksDeleteMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Mask.
        /// </summary>
        public static string IPNetworksMask {
            get {
                return ResourceManager.GetString("IPNetworksMask", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Network.
        /// </summary>
        public static string IPNetworksNetwork {
            get {
                return ResourceManager.GetString("IPNetworksNetwork", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New network.
        /// </summary>
        public static string IPNetworksNew {
            get {
                return ResourceManager.GetString("IPNetworksNew", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP or host address.
        /// </summary>
        public static string IPorHost {
            get {
                return ResourceManager.GetString("IPorHost", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enter the entire external address of the server or NAT traffic redirection device and exact port number through which is the traffic redirected to this system.
        /// </summary>
        public static string IPorHostAdvice {
            get {
                return ResourceManager.GetString("IPorHostAdvice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP Address or Host.
        /// </summary>
        public static string IPorHostPlaceholder {
            get {
                return ResourceManager.GetString("IPorHostPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Traffic of hosts.
        /// </summary>
        public static string IPTraffic {
            get {
                return ResourceManager.GetString("IPTraffic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IPv4 Addresses.
        /// </summary>
        public static string IPv4Addresses {
            get {
                return ResourceManager.GetString("IPv4Addresses", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 1xxx IPv6 Addresses.
        /// </summary>
        public static string IPv6Addresses {
            get {
                return ResourceManager.GetString("IPv6Addresses", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Is factor.
        /// </summary>
        public static string isFactor {
            get {
                return ResourceManager.GetString("isFactor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Is firm.
        /// </summary>
        public static string IsFirm {
            get {
                return ResourceManager.GetString("IsFirm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Is local.
        /// </summary>
        public static string IsLocal {
            get {
                return ResourceManager.GetString("IsLocal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Is public.
        /// </summary>
        public static string IsPublic {
            get {
                return ResourceManager.GetString("IsPublic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Is remoute.
        /// </summary>
        public static string IsRemoute {
            get {
                return ResourceManager.GetString("IsRemoute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to All Issues recipients.
        /// </summary>
        public static string IssesAllTitle {
            get {
                return ResourceManager.GetString("IssesAllTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Identification.
        /// </summary>
        public static string IssueAbonentId {
            get {
                return ResourceManager.GetString("IssueAbonentId", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Number.
        /// </summary>
        public static string IssueAbonentNumber {
            get {
                return ResourceManager.GetString("IssueAbonentNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar To active only.
        /// </summary>
        public static string IssueActiveOnly {
            get {
                return ResourceManager.GetString("IssueActiveOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to All.
        /// </summary>
        public static string IssueAll {
            get {
                return ResourceManager.GetString("IssueAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Allowed file types.
        /// </summary>
        public static string IssueAllowedList {
            get {
                return ResourceManager.GetString("IssueAllowedList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Size.
        /// </summary>
        public static string IssueAttSize {
            get {
                return ResourceManager.GetString("IssueAttSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Attachment size [MB].
        /// </summary>
        public static string IssueAttSizeDim {
            get {
                return ResourceManager.GetString("IssueAttSizeDim", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Attachment size.
        /// </summary>
        public static string IssueAttSizePlaseholder {
            get {
                return ResourceManager.GetString("IssueAttSizePlaseholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Back to Type assignment.
        /// </summary>
        public static string IssueBackLink {
            get {
                return ResourceManager.GetString("IssueBackLink", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Chat.
        /// </summary>
        public static string IssueChat {
            get {
                return ResourceManager.GetString("IssueChat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Number.
        /// </summary>
        public static string IssueChatNumber {
            get {
                return ResourceManager.GetString("IssueChatNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close.
        /// </summary>
        public static string IssueCloseBtn {
            get {
                return ResourceManager.GetString("IssueCloseBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Currently Issue no. [0] will be Closed.
        /// </summary>
        public static string IssueCloseMsg {
            get {
                return ResourceManager.GetString("IssueCloseMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please state a reason for closing the Issue..
        /// </summary>
        public static string IssueCloseReasonError {
            get {
                return ResourceManager.GetString("IssueCloseReasonError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close Issue.
        /// </summary>
        public static string IssueCloseTitle {
            get {
                return ResourceManager.GetString("IssueCloseTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close without comment.
        /// </summary>
        public static string IssueCloseWithoutComment {
            get {
                return ResourceManager.GetString("IssueCloseWithoutComment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to There is some Issue created with this type..
        /// </summary>
        public static string IssueDeleteTypeErrorMsg {
            get {
                return ResourceManager.GetString("IssueDeleteTypeErrorMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do you really want to delete this type?.
        /// </summary>
        public static string IssueDeleteTypeMsg {
            get {
                return ResourceManager.GetString("IssueDeleteTypeMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to End date.
        /// </summary>
        public static string IssueEndDate {
            get {
                return ResourceManager.GetString("IssueEndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Message was not seen..
        /// </summary>
        public static string IssueMessageNotReaded {
            get {
                return ResourceManager.GetString("IssueMessageNotReaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Message was seen..
        /// </summary>
        public static string IssueMessageReaded {
            get {
                return ResourceManager.GetString("IssueMessageReaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New messages.
        /// </summary>
        public static string IssueNewMessagesTooltip {
            get {
                return ResourceManager.GetString("IssueNewMessagesTooltip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Unread messages from operator.
        /// </summary>
        public static string IssueNewMessagesTooltipAbonent {
            get {
                return ResourceManager.GetString("IssueNewMessagesTooltipAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issue Type name.
        /// </summary>
        public static string IssueNewType {
            get {
                return ResourceManager.GetString("IssueNewType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No comment.
        /// </summary>
        public static string IssueNoComment {
            get {
                return ResourceManager.GetString("IssueNoComment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Opend Issues window, with same type, will refresh after you submit this Issue..
        /// </summary>
        public static string IssueNoRight {
            get {
                return ResourceManager.GetString("IssueNoRight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Not seen.
        /// </summary>
        public static string IssueNotReaded {
            get {
                return ResourceManager.GetString("IssueNotReaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No types available.
        /// </summary>
        public static string IssueNullAllowed {
            get {
                return ResourceManager.GetString("IssueNullAllowed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Number.
        /// </summary>
        public static string IssueNumber {
            get {
                return ResourceManager.GetString("IssueNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Seen.
        /// </summary>
        public static string IssueReaded {
            get {
                return ResourceManager.GetString("IssueReaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Closing reason.
        /// </summary>
        public static string IssueReasonPlaceholder {
            get {
                return ResourceManager.GetString("IssueReasonPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Read the rights carefully..
        /// </summary>
        public static string IssueRightDesc {
            get {
                return ResourceManager.GetString("IssueRightDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to You can transmit only a message without any attachment..
        /// </summary>
        public static string IssueRightFullDesc {
            get {
                return ResourceManager.GetString("IssueRightFullDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Advice of use.
        /// </summary>
        public static string IssueRightTitle {
            get {
                return ResourceManager.GetString("IssueRightTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues.
        /// </summary>
        public static string Issues {
            get {
                return ResourceManager.GetString("Issues", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues Archive.
        /// </summary>
        public static string IssuesArchive {
            get {
                return ResourceManager.GetString("IssuesArchive", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues - Chat.
        /// </summary>
        public static string IssuesChat {
            get {
                return ResourceManager.GetString("IssuesChat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Send.
        /// </summary>
        public static string IssueSEND {
            get {
                return ResourceManager.GetString("IssueSEND", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues settings.
        /// </summary>
        public static string IssueSettings {
            get {
                return ResourceManager.GetString("IssueSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues - Settings.
        /// </summary>
        public static string IssueSettingsTitle {
            get {
                return ResourceManager.GetString("IssueSettingsTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to You can not create a new Issue .
        /// </summary>
        public static string IssuesNoPermisionMsg {
            get {
                return ResourceManager.GetString("IssuesNoPermisionMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Begin date.
        /// </summary>
        public static string IssueStartDate {
            get {
                return ResourceManager.GetString("IssueStartDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Status.
        /// </summary>
        public static string IssueStatus {
            get {
                return ResourceManager.GetString("IssueStatus", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Subscriber has closed Issue without score.
        /// </summary>
        public static string IssueStatusClosedByAbonent {
            get {
                return ResourceManager.GetString("IssueStatusClosedByAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Operator closed Issue.
        /// </summary>
        public static string IssueStatusClosedByAdmin {
            get {
                return ResourceManager.GetString("IssueStatusClosedByAdmin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issue is still open.
        /// </summary>
        public static string IssueStatusOpen {
            get {
                return ResourceManager.GetString("IssueStatusOpen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues.
        /// </summary>
        public static string IssuesYour {
            get {
                return ResourceManager.GetString("IssuesYour", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Your Issues.
        /// </summary>
        public static string IssuesYourIssuesTypes {
            get {
                return ResourceManager.GetString("IssuesYourIssuesTypes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Message.
        /// </summary>
        public static string IssueText {
            get {
                return ResourceManager.GetString("IssueText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Message text.
        /// </summary>
        public static string IssueTextPlaceholder {
            get {
                return ResourceManager.GetString("IssueTextPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Messages total.
        /// </summary>
        public static string IssueTotalMessages {
            get {
                return ResourceManager.GetString("IssueTotalMessages", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issue Type.
        /// </summary>
        public static string IssueType {
            get {
                return ResourceManager.GetString("IssueType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Attachment size [MB].
        /// </summary>
        public static string IssueTypeAttSize {
            get {
                return ResourceManager.GetString("IssueTypeAttSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Here you can create or modify Issue Type. Once an Issue is created. it cannot be deleted, or the type cannot be changed. This option is possible only for users with the operator rights..
        /// </summary>
        public static string IssueTypeHere {
            get {
                return ResourceManager.GetString("IssueTypeHere", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID.
        /// </summary>
        public static string IssueTypeID {
            get {
                return ResourceManager.GetString("IssueTypeID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issues - Types.
        /// </summary>
        public static string IssueTypesTitle {
            get {
                return ResourceManager.GetString("IssueTypesTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to List of Issue Types.
        /// </summary>
        public static string IssueTypesYourList {
            get {
                return ResourceManager.GetString("IssueTypesYourList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Permit possibility of send files.
        /// </summary>
        public static string IssueTypeUseAttachments {
            get {
                return ResourceManager.GetString("IssueTypeUseAttachments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Type.
        /// </summary>
        public static string IssueTypeUSer {
            get {
                return ResourceManager.GetString("IssueTypeUSer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Total unread messages from subscribers.
        /// </summary>
        public static string IssueUnreadAbonentTotal {
            get {
                return ResourceManager.GetString("IssueUnreadAbonentTotal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Total unread messages by Operator.
        /// </summary>
        public static string IssueUnreadAdminTotal {
            get {
                return ResourceManager.GetString("IssueUnreadAdminTotal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to With attachment.
        /// </summary>
        public static string IssueWithAtt {
            get {
                return ResourceManager.GetString("IssueWithAtt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Issue you are writing.
        /// </summary>
        public static string IssueYour {
            get {
                return ResourceManager.GetString("IssueYour", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Item type.
        /// </summary>
        public static string ItemType {
            get {
                return ResourceManager.GetString("ItemType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Suspected fraud?.
        /// </summary>
        public static string ItsFraud {
            get {
                return ResourceManager.GetString("ItsFraud", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Signalize moment of payment made in the input currency.
        /// </summary>
        public static string ItsImportant {
            get {
                return ResourceManager.GetString("ItsImportant", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to In order to run Acrobat Reader / Adobe Reader in the background, it is necessary to specify its path in the configuration file first.
        /// </summary>
        public static string JobAcroRdEmptyMsg {
            get {
                return ResourceManager.GetString("JobAcroRdEmptyMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Actualization of subscriber list from Active Directory.
        /// </summary>
        public static string JobActionAD {
            get {
                return ResourceManager.GetString("JobActionAD", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Call Rating Procedure.
        /// </summary>
        public static string JobActionCalls {
            get {
                return ResourceManager.GetString("JobActionCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Automatic service cost payment.
        /// </summary>
        public static string JobActionCharge {
            get {
                return ResourceManager.GetString("JobActionCharge", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Actualizing exchange rates.
        /// </summary>
        public static string JobActionCurrency {
            get {
                return ResourceManager.GetString("JobActionCurrency", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Database Backup.
        /// </summary>
        public static string JobActionDBackup {
            get {
                return ResourceManager.GetString("JobActionDBackup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Run application.
        /// </summary>
        public static string JobActionEXE {
            get {
                return ResourceManager.GetString("JobActionEXE", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File system backup.
        /// </summary>
        public static string JobActionFBackup {
            get {
                return ResourceManager.GetString("JobActionFBackup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Job Group.
        /// </summary>
        public static string JobActionGroup {
            get {
                return ResourceManager.GetString("JobActionGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Bulk mailing.
        /// </summary>
        public static string JobActionNewsletter {
            get {
                return ResourceManager.GetString("JobActionNewsletter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Generate report.
        /// </summary>
        public static string JobActionReport {
            get {
                return ResourceManager.GetString("JobActionReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Add profile.
        /// </summary>
        public static string JobAddProfile {
            get {
                return ResourceManager.GetString("JobAddProfile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Send as attachment.
        /// </summary>
        public static string JobAttachReport {
            get {
                return ResourceManager.GetString("JobAttachReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Send back to list of tasks.
        /// </summary>
        public static string JobBackToTL {
            get {
                return ResourceManager.GetString("JobBackToTL", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Back to the task settings.
        /// </summary>
        public static string JobBackToTT {
            get {
                return ResourceManager.GetString("JobBackToTT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Confirm.
        /// </summary>
        public static string JobBtnConfSqlConn {
            get {
                return ResourceManager.GetString("JobBtnConfSqlConn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Open list.
        /// </summary>
        public static string JobBtnOpenList {
            get {
                return ResourceManager.GetString("JobBtnOpenList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Open log.
        /// </summary>
        public static string JobBtnOpenLog {
            get {
                return ResourceManager.GetString("JobBtnOpenLog", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select the subscriber, the parameters of which will be uploaded. The generated file will be named with the ID of the subscriber.
        /// </summary>
        public static string JobChooseLinkedAbonent {
            get {
                return ResourceManager.GetString("JobChooseLinkedAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select emaple file with required subscriber parameter. It can be CSV sample file or another CSV file with original methode of output format definition.
        ///You can use subscribers parameter like this: [#supname], [#number], [#ip], [#supgroup], [#contrnumber], [#address],[#desc],[#contact]. For contact involved IM like [#contact:3].
        ///.
        /// </summary>
        public static string JobChooseMask {
            get {
                return ResourceManager.GetString("JobChooseMask", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select desired form..
        /// </summary>
        public static string JobChooseReport {
            get {
                return ResourceManager.GetString("JobChooseReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Set up SQL connection.
        /// </summary>
        public static string JobConfSqlConn {
            get {
                return ResourceManager.GetString("JobConfSqlConn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to SQL connection is not correctly specified. Please setup it using associated link..
        /// </summary>
        public static string JobConfSqlConnHere {
            get {
                return ResourceManager.GetString("JobConfSqlConnHere", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Currency.
        /// </summary>
        public static string JobCurrency {
            get {
                return ResourceManager.GetString("JobCurrency", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Code.
        /// </summary>
        public static string JobCurrencyCode {
            get {
                return ResourceManager.GetString("JobCurrencyCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Currency code.
        /// </summary>
        public static string JobCurrencyCodePlaceholder {
            get {
                return ResourceManager.GetString("JobCurrencyCodePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose an online currency from www.currencyconverterapi.com.
        /// </summary>
        public static string JobCurrencyEditEK {
            get {
                return ResourceManager.GetString("JobCurrencyEditEK", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Find a currency.
        /// </summary>
        public static string JobCurrencyEditEKPlaceholder {
            get {
                return ResourceManager.GetString("JobCurrencyEditEKPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please choose some currency..
        /// </summary>
        public static string JobCurrencyEditEmptyCodeMsg {
            get {
                return ResourceManager.GetString("JobCurrencyEditEmptyCodeMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Factor.
        /// </summary>
        public static string JobCurrencyEditFactor {
            get {
                return ResourceManager.GetString("JobCurrencyEditFactor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Regular expression.
        /// </summary>
        public static string JobCurrencyEditRegexp {
            get {
                return ResourceManager.GetString("JobCurrencyEditRegexp", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enter the regular expression..
        /// </summary>
        public static string JobCurrencyEditRegexpPlaceholder {
            get {
                return ResourceManager.GetString("JobCurrencyEditRegexpPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Decimal places.
        /// </summary>
        public static string JobCurrencyEditSK1 {
            get {
                return ResourceManager.GetString("JobCurrencyEditSK1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Decimal places.
        /// </summary>
        public static string JobCurrencyEditSK1Placeholder {
            get {
                return ResourceManager.GetString("JobCurrencyEditSK1Placeholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Separator more than 3 digits.
        /// </summary>
        public static string JobCurrencyEditSK2 {
            get {
                return ResourceManager.GetString("JobCurrencyEditSK2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enter number..
        /// </summary>
        public static string JobCurrencyEditSK2Placeholder {
            get {
                return ResourceManager.GetString("JobCurrencyEditSK2Placeholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Decimal point.
        /// </summary>
        public static string JobCurrencyEditSplitter {
            get {
                return ResourceManager.GetString("JobCurrencyEditSplitter", resourceCulture);
            }
        }
    }
}
