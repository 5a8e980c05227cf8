namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {
        
        public static string Categories {
            get {
                return ResourceManager.GetString("Categories", resourceCulture);
            }
        }
        
        public static string Category {
            get {
                return ResourceManager.GetString("Category", resourceCulture);
            }
        }
        
        public static string CategoryEmptyName {
            get {
                return ResourceManager.GetString("CategoryEmptyName", resourceCulture);
            }
        }
        
        public static string CategoryName {
            get {
                return ResourceManager.GetString("CategoryName", resourceCulture);
            }
        }
        
        public static string CategoryNameTxt {
            get {
                return ResourceManager.GetString("CategoryNameTxt", resourceCulture);
            }
        }
        
        public static string CategoryNameTxtPlaceholder {
            get {
                return ResourceManager.GetString("CategoryNameTxtPlaceholder", resourceCulture);
            }
        }
        
        public static string CategoryСredit {
            get {
                return ResourceManager.GetString("CategoryСredit", resourceCulture);
            }
        }
        
        public static string CDRFiles {
            get {
                return ResourceManager.GetString("CDRFiles", resourceCulture);
            }
        }
        
        public static string CDRFileSizeAdvice {
            get {
                return ResourceManager.GetString("CDRFileSizeAdvice", resourceCulture);
            }
        }
        
        public static string CDRFilesUploadError {
            get {
                return ResourceManager.GetString("CDRFilesUploadError", resourceCulture);
            }
        }
        
        public static string CDRGettingInterval {
            get {
                return ResourceManager.GetString("CDRGettingInterval", resourceCulture);
            }
        }
        
        public static string CDRProcessingSettings {
            get {
                return ResourceManager.GetString("CDRProcessingSettings", resourceCulture);
            }
        }
        
        public static string ChangeChargedservice {
            get {
                return ResourceManager.GetString("ChangeChargedservice", resourceCulture);
            }
        }
        
        public static string ChangeClassOfservice {
            get {
                return ResourceManager.GetString("ChangeClassOfservice", resourceCulture);
            }
        }
        
        public static string ChangeDataSourceConnectionOptions {
            get {
                return ResourceManager.GetString("ChangeDataSourceConnectionOptions", resourceCulture);
            }
        }
        
        public static string ChangedDashboardOrder {
            get {
                return ResourceManager.GetString("ChangedDashboardOrder", resourceCulture);
            }
        }
        
        public static string ChangeDescription {
            get {
                return ResourceManager.GetString("ChangeDescription", resourceCulture);
            }
        }
        
        public static string ChangeLimit {
            get {
                return ResourceManager.GetString("ChangeLimit", resourceCulture);
            }
        }
        
        public static string ChangePassword {
            get {
                return ResourceManager.GetString("ChangePassword", resourceCulture);
            }
        }
        
        public static string ChangeRatePlanAlert {
            get {
                return ResourceManager.GetString("ChangeRatePlanAlert", resourceCulture);
            }
        }
        
        public static string ChangeRestrictionStatusManually {
            get {
                return ResourceManager.GetString("ChangeRestrictionStatusManually", resourceCulture);
            }
        }
        
        public static string ChangeServerConnection {
            get {
                return ResourceManager.GetString("ChangeServerConnection", resourceCulture);
            }
        }
        
        public static string ChangeSize {
            get {
                return ResourceManager.GetString("ChangeSize", resourceCulture);
            }
        }
        
        public static string ChangesSaved {
            get {
                return ResourceManager.GetString("ChangesSaved", resourceCulture);
            }
        }
        
        public static string ChangesSavedWithErrors {
            get {
                return ResourceManager.GetString("ChangesSavedWithErrors", resourceCulture);
            }
        }
        
        public static string Charge {
            get {
                return ResourceManager.GetString("Charge", resourceCulture);
            }
        }
        
        public static string ChargeBtn {
            get {
                return ResourceManager.GetString("ChargeBtn", resourceCulture);
            }
        }
        
        public static string ChargeCallTransfersActualCallParties {
            get {
                return ResourceManager.GetString("ChargeCallTransfersActualCallParties", resourceCulture);
            }
        }
        
        public static string ChargeDate {
            get {
                return ResourceManager.GetString("ChargeDate", resourceCulture);
            }
        }
        
        public static string ChargeDateTitle {
            get {
                return ResourceManager.GetString("ChargeDateTitle", resourceCulture);
            }
        }
        
        public static string ChargeDateTitlePlaceholder {
            get {
                return ResourceManager.GetString("ChargeDateTitlePlaceholder", resourceCulture);
            }
        }
        
        public static string ChargedPayment {
            get {
                return ResourceManager.GetString("ChargedPayment", resourceCulture);
            }
        }
        
        public static string ChargeMonthTitle {
            get {
                return ResourceManager.GetString("ChargeMonthTitle", resourceCulture);
            }
        }
        
        public static string ChargePeriodic {
            get {
                return ResourceManager.GetString("ChargePeriodic", resourceCulture);
            }
        }
        
        public static string ChargePeriodicServices {
            get {
                return ResourceManager.GetString("ChargePeriodicServices", resourceCulture);
            }
        }
        
        public static string ChargeService {
            get {
                return ResourceManager.GetString("ChargeService", resourceCulture);
            }
        }
        
        public static string ChargeServices {
            get {
                return ResourceManager.GetString("ChargeServices", resourceCulture);
            }
        }
        
        public static string ChargeTransfersToInitiator {
            get {
                return ResourceManager.GetString("ChargeTransfersToInitiator", resourceCulture);
            }
        }
        
        public static string ChargeValue {
            get {
                return ResourceManager.GetString("ChargeValue", resourceCulture);
            }
        }
        
        public static string Check {
            get {
                return ResourceManager.GetString("Check", resourceCulture);
            }
        }
        
        public static string ChoiseScriptType {
            get {
                return ResourceManager.GetString("ChoiseScriptType", resourceCulture);
            }
        }
        
        public static string Choose {
            get {
                return ResourceManager.GetString("Choose", resourceCulture);
            }
        }
        
        public static string ChooseAnAction {
            get {
                return ResourceManager.GetString("ChooseAnAction", resourceCulture);
            }
        }
        
        public static string ChooseFile {
            get {
                return ResourceManager.GetString("ChooseFile", resourceCulture);
            }
        }
        
        public static string ChooseReport {
            get {
                return ResourceManager.GetString("ChooseReport", resourceCulture);
            }
        }
        
        public static string City {
            get {
                return ResourceManager.GetString("City", resourceCulture);
            }
        }
        
        public static string ClaimsDescription {
            get {
                return ResourceManager.GetString("ClaimsDescription", resourceCulture);
            }
        }
        
        public static string ClaimsSetupFor {
            get {
                return ResourceManager.GetString("ClaimsSetupFor", resourceCulture);
            }
        }
        
        public static string Class {
            get {
                return ResourceManager.GetString("Class", resourceCulture);
            }
        }
        
        public static string ClassPlaceholder {
            get {
                return ResourceManager.GetString("ClassPlaceholder", resourceCulture);
            }
        }
        
        public static string CleanDebit {
            get {
                return ResourceManager.GetString("CleanDebit", resourceCulture);
            }
        }
        
        public static string Cleaning {
            get {
                return ResourceManager.GetString("Cleaning", resourceCulture);
            }
        }
        
        public static string CleanRate {
            get {
                return ResourceManager.GetString("CleanRate", resourceCulture);
            }
        }
        
        public static string CleanSameSelectedInvoiceMsg {
            get {
                return ResourceManager.GetString("CleanSameSelectedInvoiceMsg", resourceCulture);
            }
        }
        
        public static string CleanSelectedInvoiceMsg {
            get {
                return ResourceManager.GetString("CleanSelectedInvoiceMsg", resourceCulture);
            }
        }
        
        public static string Clear {
            get {
                return ResourceManager.GetString("Clear", resourceCulture);
            }
        }
        
        public static string ClearCache {
            get {
                return ResourceManager.GetString("ClearCache", resourceCulture);
            }
        }
        
        public static string ClearCacheButton {
            get {
                return ResourceManager.GetString("ClearCacheButton", resourceCulture);
            }
        }
        
        public static string ClearingCacheInfo {
            get {
                return ResourceManager.GetString("ClearingCacheInfo", resourceCulture);
            }
        }
        
        public static string ClearInvoices {
            get {
                return ResourceManager.GetString("ClearInvoices", resourceCulture);
            }
        }
        
        public static string ClearLogMessage {
            get {
                return ResourceManager.GetString("ClearLogMessage", resourceCulture);
            }
        }
        
        public static string ClearLogMsg {
            get {
                return ResourceManager.GetString("ClearLogMsg", resourceCulture);
            }
        }
        
        public static string ClearLogTitle {
            get {
                return ResourceManager.GetString("ClearLogTitle", resourceCulture);
            }
        }
        
        public static string ClearMonthAll {
            get {
                return ResourceManager.GetString("ClearMonthAll", resourceCulture);
            }
        }
        
        public static string ClearMonthInvoices {
            get {
                return ResourceManager.GetString("ClearMonthInvoices", resourceCulture);
            }
        }
        
        public static string ClearMonthMsg {
            get {
                return ResourceManager.GetString("ClearMonthMsg", resourceCulture);
            }
        }
        
        public static string ClearMonthSvc {
            get {
                return ResourceManager.GetString("ClearMonthSvc", resourceCulture);
            }
        }
        
        public static string ClearMonthTitle {
            get {
                return ResourceManager.GetString("ClearMonthTitle", resourceCulture);
            }
        }
        
        public static string ClearOldCalls {
            get {
                return ResourceManager.GetString("ClearOldCalls", resourceCulture);
            }
        }
        
        public static string ClearReportConstant {
            get {
                return ResourceManager.GetString("ClearReportConstant", resourceCulture);
            }
        }
        
        public static string ClearTempFolder {
            get {
                return ResourceManager.GetString("ClearTempFolder", resourceCulture);
            }
        }
        
        public static string ClearСharge {
            get {
                return ResourceManager.GetString("ClearСharge", resourceCulture);
            }
        }
        
        public static string ClickHere {
            get {
                return ResourceManager.GetString("ClickHere", resourceCulture);
            }
        }
        
        public static string ClickSaveInPBXOptionsApplyNewConfig {
            get {
                return ResourceManager.GetString("ClickSaveInPBXOptionsApplyNewConfig", resourceCulture);
            }
        }
        
        public static string ClientNumber {
            get {
                return ResourceManager.GetString("ClientNumber", resourceCulture);
            }
        }
        
        public static string ClientNumberPlaceholder {
            get {
                return ResourceManager.GetString("ClientNumberPlaceholder", resourceCulture);
            }
        }
        
        public static string Close {
            get {
                return ResourceManager.GetString("Close", resourceCulture);
            }
        }
        
        public static string CloseAfterFix {
            get {
                return ResourceManager.GetString("CloseAfterFix", resourceCulture);
            }
        }
        
        public static string CloseButton {
            get {
                return ResourceManager.GetString("CloseButton", resourceCulture);
            }
        }
        
        public static string CloseLeftMenu {
            get {
                return ResourceManager.GetString("CloseLeftMenu", resourceCulture);
            }
        }
        
        public static string Code {
            get {
                return ResourceManager.GetString("Code", resourceCulture);
            }
        }
        
        public static string CodeFormat {
            get {
                return ResourceManager.GetString("CodeFormat", resourceCulture);
            }
        }
        
        public static string CodeOfKharkiv {
            get {
                return ResourceManager.GetString("CodeOfKharkiv", resourceCulture);
            }
        }
        
        public static string CodeOfUkraine {
            get {
                return ResourceManager.GetString("CodeOfUkraine", resourceCulture);
            }
        }
        
        public static string CodePlaceholder {
            get {
                return ResourceManager.GetString("CodePlaceholder", resourceCulture);
            }
        }
        
        public static string Codes {
            get {
                return ResourceManager.GetString("Codes", resourceCulture);
            }
        }
        
        public static string CollapseAll {
            get {
                return ResourceManager.GetString("CollapseAll", resourceCulture);
            }
        }
        
        public static string ColorPlaceholder {
            get {
                return ResourceManager.GetString("ColorPlaceholder", resourceCulture);
            }
        }
        
        public static string CommandTimeout {
            get {
                return ResourceManager.GetString("CommandTimeout", resourceCulture);
            }
        }
        
        public static string CommandTimeoutPlaceholder {
            get {
                return ResourceManager.GetString("CommandTimeoutPlaceholder", resourceCulture);
            }
        }
        
        public static string Comment {
            get {
                return ResourceManager.GetString("Comment", resourceCulture);
            }
        }
        
        public static string CommentA {
            get {
                return ResourceManager.GetString("CommentA", resourceCulture);
            }
        }
        
        public static string CommentB {
            get {
                return ResourceManager.GetString("CommentB", resourceCulture);
            }
        }
        
        public static string Comments {
            get {
                return ResourceManager.GetString("Comments", resourceCulture);
            }
        }
        
        public static string CommonTelephoneCodes {
            get {
                return ResourceManager.GetString("CommonTelephoneCodes", resourceCulture);
            }
        }
        
        public static string CommunicationPort {
            get {
                return ResourceManager.GetString("CommunicationPort", resourceCulture);
            }
        }
        
        public static string CompanyName {
            get {
                return ResourceManager.GetString("CompanyName", resourceCulture);
            }
        }
        
        public static string CompanyNamePlaceholder {
            get {
                return ResourceManager.GetString("CompanyNamePlaceholder", resourceCulture);
            }
        }
        
        public static string ComparableLineColor {
            get {
                return ResourceManager.GetString("ComparableLineColor", resourceCulture);
            }
        }
        
        public static string CompareIDPlaceholder {
            get {
                return ResourceManager.GetString("CompareIDPlaceholder", resourceCulture);
            }
        }
        
        public static string CompareWith {
            get {
                return ResourceManager.GetString("CompareWith", resourceCulture);
            }
        }
        
        public static string Complete {
            get {
                return ResourceManager.GetString("Complete", resourceCulture);
            }
        }
        
        public static string CompleteBtn {
            get {
                return ResourceManager.GetString("CompleteBtn", resourceCulture);
            }
        }
        
        public static string Completed {
            get {
                return ResourceManager.GetString("Completed", resourceCulture);
            }
        }
        
        public static string CompleteWorkOrder {
            get {
                return ResourceManager.GetString("CompleteWorkOrder", resourceCulture);
            }
        }
        
        public static string Completion {
            get {
                return ResourceManager.GetString("Completion", resourceCulture);
            }
        }
        
        public static string CompletionAction {
            get {
                return ResourceManager.GetString("CompletionAction", resourceCulture);
            }
        }
        
        public static string Components {
            get {
                return ResourceManager.GetString("Components", resourceCulture);
            }
        }
        
        public static string Compression {
            get {
                return ResourceManager.GetString("Compression", resourceCulture);
            }
        }
        
        public static string ConfigCategories {
            get {
                return ResourceManager.GetString("ConfigCategories", resourceCulture);
            }
        }
        
        public static string Configuration {
            get {
                return ResourceManager.GetString("Configuration", resourceCulture);
            }
        }
        
        public static string Configure {
            get {
                return ResourceManager.GetString("Configure", resourceCulture);
            }
        }
        
        public static string ConfigureCompleted {
            get {
                return ResourceManager.GetString("ConfigureCompleted", resourceCulture);
            }
        }
        
        public static string ConfiguringTheCdrFields {
            get {
                return ResourceManager.GetString("ConfiguringTheCdrFields", resourceCulture);
            }
        }
        
        public static string ConfirmMultiplePBXDeletionMsg {
            get {
                return ResourceManager.GetString("ConfirmMultiplePBXDeletionMsg", resourceCulture);
            }
        }
        
        public static string ConfirmMultiplePBXNodesDeletionMsg {
            get {
                return ResourceManager.GetString("ConfirmMultiplePBXNodesDeletionMsg", resourceCulture);
            }
        }
        
        public static string ConfirmPassword {
            get {
                return ResourceManager.GetString("ConfirmPassword", resourceCulture);
            }
        }
        
        public static string ConfirmPBXDeletionMsg {
            get {
                return ResourceManager.GetString("ConfirmPBXDeletionMsg", resourceCulture);
            }
        }
        
        public static string ConfirmPBXNodeDeletionMsg {
            get {
                return ResourceManager.GetString("ConfirmPBXNodeDeletionMsg", resourceCulture);
            }
        }
        
        public static string ConnectDate {
            get {
                return ResourceManager.GetString("ConnectDate", resourceCulture);
            }
        }
        
        public static string ConnectionFail {
            get {
                return ResourceManager.GetString("ConnectionFail", resourceCulture);
            }
        }
        
        public static string ConnectionString {
            get {
                return ResourceManager.GetString("ConnectionString", resourceCulture);
            }
        }
        
        public static string ConnectionType {
            get {
                return ResourceManager.GetString("ConnectionType", resourceCulture);
            }
        }
        
        public static string ConnectToDatabaseServer {
            get {
                return ResourceManager.GetString("ConnectToDatabaseServer", resourceCulture);
            }
        }
        
        public static string Contact {
            get {
                return ResourceManager.GetString("Contact", resourceCulture);
            }
        }
        
        public static string ContactEmpty {
            get {
                return ResourceManager.GetString("ContactEmpty", resourceCulture);
            }
        }
        
        public static string ContactPhoneNumber {
            get {
                return ResourceManager.GetString("ContactPhoneNumber", resourceCulture);
            }
        }
        
        public static string ContactPhones {
            get {
                return ResourceManager.GetString("ContactPhones", resourceCulture);
            }
        }
        
        public static string ContactPlaceholder {
            get {
                return ResourceManager.GetString("ContactPlaceholder", resourceCulture);
            }
        }
        
        public static string Contacts {
            get {
                return ResourceManager.GetString("Contacts", resourceCulture);
            }
        }
        
        public static string Continue {
            get {
                return ResourceManager.GetString("Continue", resourceCulture);
            }
        }
        
        public static string Contract {
            get {
                return ResourceManager.GetString("Contract", resourceCulture);
            }
        }
        
        public static string ContractFrom {
            get {
                return ResourceManager.GetString("ContractFrom", resourceCulture);
            }
        }
        
        public static string Control {
            get {
                return ResourceManager.GetString("Control", resourceCulture);
            }
        }
        
        public static string ControlAccounts {
            get {
                return ResourceManager.GetString("ControlAccounts", resourceCulture);
            }
        }
        
        public static string Controlexpenses {
            get {
                return ResourceManager.GetString("Controlexpenses", resourceCulture);
            }
        }
        
        public static string ConvertNumber {
            get {
                return ResourceManager.GetString("ConvertNumber", resourceCulture);
            }
        }
        
        public static string CopiedSuccess {
            get {
                return ResourceManager.GetString("CopiedSuccess", resourceCulture);
            }
        }
        
        public static string Copy {
            get {
                return ResourceManager.GetString("Copy", resourceCulture);
            }
        }
        
        public static string CopyCell {
            get {
                return ResourceManager.GetString("CopyCell", resourceCulture);
            }
        }
        
        public static string CopyRow {
            get {
                return ResourceManager.GetString("CopyRow", resourceCulture);
            }
        }
        
        public static string CorrectTimeZone {
            get {
                return ResourceManager.GetString("CorrectTimeZone", resourceCulture);
            }
        }
        
        public static string CorrectTransfersDurations {
            get {
                return ResourceManager.GetString("CorrectTransfersDurations", resourceCulture);
            }
        }
        
        public static string CorrectTransfersDurationsAdvice {
            get {
                return ResourceManager.GetString("CorrectTransfersDurationsAdvice", resourceCulture);
            }
        }
        
        public static string Cost {
            get {
                return ResourceManager.GetString("Cost", resourceCulture);
            }
        }
        
        public static string CostHistoryTitle {
            get {
                return ResourceManager.GetString("CostHistoryTitle", resourceCulture);
            }
        }
        
        public static string CostsHistory {
            get {
                return ResourceManager.GetString("CostsHistory", resourceCulture);
            }
        }
        
        public static string Count {
            get {
                return ResourceManager.GetString("Count", resourceCulture);
            }
        }
        
        public static string Countries {
            get {
                return ResourceManager.GetString("Countries", resourceCulture);
            }
        }
        
        public static string CountryCode {
            get {
                return ResourceManager.GetString("CountryCode", resourceCulture);
            }
        }
        
        public static string CountryCodePlaceholder {
            get {
                return ResourceManager.GetString("CountryCodePlaceholder", resourceCulture);
            }
        }
        
        public static string CPURequirements {
            get {
                return ResourceManager.GetString("CPURequirements", resourceCulture);
            }
        }
        
        public static string Create {
            get {
                return ResourceManager.GetString("Create", resourceCulture);
            }
        }
        
        public static string CreateANewAccount {
            get {
                return ResourceManager.GetString("CreateANewAccount", resourceCulture);
            }
        }
        
        public static string CreateCopy {
            get {
                return ResourceManager.GetString("CreateCopy", resourceCulture);
            }
        }
        
        public static string Created {
            get {
                return ResourceManager.GetString("Created", resourceCulture);
            }
        }
        
        public static string CreateDBBackup {
            get {
                return ResourceManager.GetString("CreateDBBackup", resourceCulture);
            }
        }
        
        public static string CreateEmployeesPagePart1 {
            get {
                return ResourceManager.GetString("CreateEmployeesPagePart1", resourceCulture);
            }
        }
        
        public static string CreateEmployeesPagePart2 {
            get {
                return ResourceManager.GetString("CreateEmployeesPagePart2", resourceCulture);
            }
        }
        
        public static string CreateGroup {
            get {
                return ResourceManager.GetString("CreateGroup", resourceCulture);
            }
        }
        
        public static string CreateObserver {
            get {
                return ResourceManager.GetString("CreateObserver", resourceCulture);
            }
        }
        
        public static string CreatePrefix {
            get {
                return ResourceManager.GetString("CreatePrefix", resourceCulture);
            }
        }
        
        public static string CreateProvider {
            get {
                return ResourceManager.GetString("CreateProvider", resourceCulture);
            }
        }
        
        public static string CreateProviderDetalization {
            get {
                return ResourceManager.GetString("CreateProviderDetalization", resourceCulture);
            }
        }
        
        public static string CreateWorkOrder {
            get {
                return ResourceManager.GetString("CreateWorkOrder", resourceCulture);
            }
        }
        
        public static string CreationPeriod {
            get {
                return ResourceManager.GetString("CreationPeriod", resourceCulture);
            }
        }
        
        public static string Credentials {
            get {
                return ResourceManager.GetString("Credentials", resourceCulture);
            }
        }
        
        public static string Credit {
            get {
                return ResourceManager.GetString("Credit", resourceCulture);
            }
        }
        
        public static string CreditPlaceholder {
            get {
                return ResourceManager.GetString("CreditPlaceholder", resourceCulture);
            }
        }
        
        public static string CSVDelimiter {
            get {
                return ResourceManager.GetString("CSVDelimiter", resourceCulture);
            }
        }
        
        public static string CSVDelimiterPlaceholder {
            get {
                return ResourceManager.GetString("CSVDelimiterPlaceholder", resourceCulture);
            }
        }
        
        public static string Currency {
            get {
                return ResourceManager.GetString("Currency", resourceCulture);
            }
        }
        
        public static string CurrencyID {
            get {
                return ResourceManager.GetString("CurrencyID", resourceCulture);
            }
        }
        
        public static string CurrencyIDFind {
            get {
                return ResourceManager.GetString("CurrencyIDFind", resourceCulture);
            }
        }
        
        public static string CurrencyIDPlaceholder {
            get {
                return ResourceManager.GetString("CurrencyIDPlaceholder", resourceCulture);
            }
        }
        
        public static string CurrencyRateAdd {
            get {
                return ResourceManager.GetString("CurrencyRateAdd", resourceCulture);
            }
        }
        
        public static string CurrencyRateCancel {
            get {
                return ResourceManager.GetString("CurrencyRateCancel", resourceCulture);
            }
        }
        
        public static string CurrencyRateCaution {
            get {
                return ResourceManager.GetString("CurrencyRateCaution", resourceCulture);
            }
        }
        
        public static string CurrencyRateCautionMsg {
            get {
                return ResourceManager.GetString("CurrencyRateCautionMsg", resourceCulture);
            }
        }
        
        public static string CurrencyRateCurrency {
            get {
                return ResourceManager.GetString("CurrencyRateCurrency", resourceCulture);
            }
        }
        
        public static string CurrencyRateDelMsg {
            get {
                return ResourceManager.GetString("CurrencyRateDelMsg", resourceCulture);
            }
        }
        
        public static string CurrencyRateDelRateMsg {
            get {
                return ResourceManager.GetString("CurrencyRateDelRateMsg", resourceCulture);
            }
        }
        
        public static string CurrencyRateDelTitle {
            get {
                return ResourceManager.GetString("CurrencyRateDelTitle", resourceCulture);
            }
        }
        
        public static string CurrencyRateDone {
            get {
                return ResourceManager.GetString("CurrencyRateDone", resourceCulture);
            }
        }
        
        public static string CurrencyRateEdit {
            get {
                return ResourceManager.GetString("CurrencyRateEdit", resourceCulture);
            }
        }
        
        public static string CurrencyRateNamePlaceholder {
            get {
                return ResourceManager.GetString("CurrencyRateNamePlaceholder", resourceCulture);
            }
        }
        
        public static string CurrencyRateRate {
            get {
                return ResourceManager.GetString("CurrencyRateRate", resourceCulture);
            }
        }
        
        public static string CurrencyRateRateAdd {
            get {
                return ResourceManager.GetString("CurrencyRateRateAdd", resourceCulture);
            }
        }
        
        public static string CurrencyRateRateEdit {
            get {
                return ResourceManager.GetString("CurrencyRateRateEdit", resourceCulture);
            }
        }
        
        public static string CurrencyRateRates {
            get {
                return ResourceManager.GetString("CurrencyRateRates", resourceCulture);
            }
        }
        
        public static string CurrencyRateRateTableDate {
            get {
                return ResourceManager.GetString("CurrencyRateRateTableDate", resourceCulture);
            }
        }
        
        public static string CurrencyRateRateTableRate {
            get {
                return ResourceManager.GetString("CurrencyRateRateTableRate", resourceCulture);
            }
        }
        
        public static string CurrencyRateRateTableToCur {
            get {
                return ResourceManager.GetString("CurrencyRateRateTableToCur", resourceCulture);
            }
        }
        
        public static string CurrencyRateRecDate {
            get {
                return ResourceManager.GetString("CurrencyRateRecDate", resourceCulture);
            }
        }
        
        public static string CurrencyRateRename {
            get {
                return ResourceManager.GetString("CurrencyRateRename", resourceCulture);
            }
        }
        
        public static string CurrencyRates {
            get {
                return ResourceManager.GetString("CurrencyRates", resourceCulture);
            }
        }
        
        public static string CurrencyRateSetupMain {
            get {
                return ResourceManager.GetString("CurrencyRateSetupMain", resourceCulture);
            }
        }
        
        public static string CurrencyRateSetupSearch {
            get {
                return ResourceManager.GetString("CurrencyRateSetupSearch", resourceCulture);
            }
        }
        
        public static string CurrencyRateTableCode {
            get {
                return ResourceManager.GetString("CurrencyRateTableCode", resourceCulture);
            }
        }
        
        public static string CurrencyRateTableCRate {
            get {
                return ResourceManager.GetString("CurrencyRateTableCRate", resourceCulture);
            }
        }
        
        public static string CurrencyRateTableDesc {
            get {
                return ResourceManager.GetString("CurrencyRateTableDesc", resourceCulture);
            }
        }
        
        public static string CurrencyRateTableName {
            get {
                return ResourceManager.GetString("CurrencyRateTableName", resourceCulture);
            }
        }
        
        public static string CurrentCountry {
            get {
                return ResourceManager.GetString("CurrentCountry", resourceCulture);
            }
        }
        
        public static string CurrentJournal {
            get {
                return ResourceManager.GetString("CurrentJournal", resourceCulture);
            }
        }
        
        public static string CurrentKeyProperties {
            get {
                return ResourceManager.GetString("CurrentKeyProperties", resourceCulture);
            }
        }
        
        public static string CurrentKeyPropertiesDescription {
            get {
                return ResourceManager.GetString("CurrentKeyPropertiesDescription", resourceCulture);
            }
        }
        
        public static string CurrentPass {
            get {
                return ResourceManager.GetString("CurrentPass", resourceCulture);
            }
        }
        
        public static string CurrentPassPlaceholder {
            get {
                return ResourceManager.GetString("CurrentPassPlaceholder", resourceCulture);
            }
        }
        
        public static string CurrentPassword {
            get {
                return ResourceManager.GetString("CurrentPassword", resourceCulture);
            }
        }
        
        public static string CurrentPasswordMatchFailedMsg {
            get {
                return ResourceManager.GetString("CurrentPasswordMatchFailedMsg", resourceCulture);
            }
        }
        
        public static string CurrentRatePlan {
            get {
                return ResourceManager.GetString("CurrentRatePlan", resourceCulture);
            }
        }
        
        public static string CurrentState {
            get {
                return ResourceManager.GetString("CurrentState", resourceCulture);
            }
        }
        
        public static string Custom {
            get {
                return ResourceManager.GetString("Custom", resourceCulture);
            }
        }
        
        public static string CustomerDetails {
            get {
                return ResourceManager.GetString("CustomerDetails", resourceCulture);
            }
        }
        
        public static string CustomerGroupingPart1 {
            get {
                return ResourceManager.GetString("CustomerGroupingPart1", resourceCulture);
            }
        }
        
        public static string CustomerGroupingPart2 {
            get {
                return ResourceManager.GetString("CustomerGroupingPart2", resourceCulture);
            }
        }
        
        public static string CustomerInfo {
            get {
                return ResourceManager.GetString("CustomerInfo", resourceCulture);
            }
        }
        
        public static string CustomerName {
            get {
                return ResourceManager.GetString("CustomerName", resourceCulture);
            }
        }
        
        public static string CustomerNameTitle {
            get {
                return ResourceManager.GetString("CustomerNameTitle", resourceCulture);
            }
        }
        
        public static string Customers {
            get {
                return ResourceManager.GetString("Customers", resourceCulture);
            }
        }
        
        public static string CustomerService {
            get {
                return ResourceManager.GetString("CustomerService", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_Application {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_Application", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_Auto {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_Auto", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_EveryDay {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_EveryDay", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_EveryMonth {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_EveryMonth", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_EveryWeek {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_EveryWeek", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_EveryYear {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_EveryYear", resourceCulture);
            }
        }
        
        public static string CustomerServicePeriod_Manual {
            get {
                return ResourceManager.GetString("CustomerServicePeriod_Manual", resourceCulture);
            }
        }
        
        public static string CustomerServices {
            get {
                return ResourceManager.GetString("CustomerServices", resourceCulture);
            }
        }
        
        public static string CustomerServicesActiveNo {
            get {
                return ResourceManager.GetString("CustomerServicesActiveNo", resourceCulture);
            }
        }
        
        public static string CustomerServicesActiveService {
            get {
                return ResourceManager.GetString("CustomerServicesActiveService", resourceCulture);
            }
        }
        
        public static string CustomerServicesActiveYes {
            get {
                return ResourceManager.GetString("CustomerServicesActiveYes", resourceCulture);
            }
        }
        
        public static string CustomerServicesAlignPeriod {
            get {
                return ResourceManager.GetString("CustomerServicesAlignPeriod", resourceCulture);
            }
        }
        
        public static string CustomerServicesAssumMonth {
            get {
                return ResourceManager.GetString("CustomerServicesAssumMonth", resourceCulture);
            }
        }
        
        public static string CustomerServicesBundlesList {
            get {
                return ResourceManager.GetString("CustomerServicesBundlesList", resourceCulture);
            }
        }
        
        public static string CustomerServicesDeleting2Msg {
            get {
                return ResourceManager.GetString("CustomerServicesDeleting2Msg", resourceCulture);
            }
        }
        
        public static string CustomerServicesDeletingHistoryMsg {
            get {
                return ResourceManager.GetString("CustomerServicesDeletingHistoryMsg", resourceCulture);
            }
        }
        
        public static string CustomerServicesDeletingMsg {
            get {
                return ResourceManager.GetString("CustomerServicesDeletingMsg", resourceCulture);
            }
        }
    }
}
