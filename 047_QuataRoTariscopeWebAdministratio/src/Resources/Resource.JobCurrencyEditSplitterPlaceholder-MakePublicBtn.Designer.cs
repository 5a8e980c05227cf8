namespace QuataRo.Tariscope.WebAdministration.Resources {
    /// <summary>
    ///   Класс ресурса со строгой типизацией для поиска локализованных строк и т.д.
    /// </summary>
    // Этот класс создан автоматически классом StronglyTypedResourceBuilder
    // с помощью такого средства, как ResGen или Visual Studio.
    // Чтобы добавить или удалить член, измените файл .ResX и снова запустите ResGen
    // с параметром /str или перестройте свой проект VS.
    public partial class Resource {

        public static string JobCurrencyEditSplitterPlaceholder {
            get {
                return ResourceManager.GetString("JobCurrencyEditSplitterPlaceholder", resourceCulture);
            }
        }

        public static string JobCurrencyEditURLPlaceholder {
            get {
                return ResourceManager.GetString("JobCurrencyEditURLPlaceholder", resourceCulture);
            }
        }

        public static string JobCurrencyProfile {
            get {
                return ResourceManager.GetString("JobCurrencyProfile", resourceCulture);
            }
        }

        public static string JobCustomFilter {
            get {
                return ResourceManager.GetString("JobCustomFilter", resourceCulture);
            }
        }

        public static string JobDeleteCurrencyItem {
            get {
                return ResourceManager.GetString("JobDeleteCurrencyItem", resourceCulture);
            }
        }

        public static string JobDeleteProfile {
            get {
                return ResourceManager.GetString("JobDeleteProfile", resourceCulture);
            }
        }

        public static string JobDeleteSelected {
            get {
                return ResourceManager.GetString("JobDeleteSelected", resourceCulture);
            }
        }
        
        public static string JobEditFilterTooltip {
            get {
                return ResourceManager.GetString("JobEditFilterTooltip", resourceCulture);
            }
        }

        public static string JobEditTitle {
            get {
                return ResourceManager.GetString("JobEditTitle", resourceCulture);
            }
        }

        public static string JobEvery {
            get {
                return ResourceManager.GetString("JobEvery", resourceCulture);
            }
        }

        public static string JobEveryPlaceHolder {
            get {
                return ResourceManager.GetString("JobEveryPlaceHolder", resourceCulture);
            }
        }

        public static string JobExeArguments {
            get {
                return ResourceManager.GetString("JobExeArguments", resourceCulture);
            }
        }

        public static string JobExeArgumentsPlaceholder {
            get {
                return ResourceManager.GetString("JobExeArgumentsPlaceholder", resourceCulture);
            }
        }

        public static string JobExeFilePath {
            get {
                return ResourceManager.GetString("JobExeFilePath", resourceCulture);
            }
        }

        public static string JobFileMaskPlaceholder {
            get {
                return ResourceManager.GetString("JobFileMaskPlaceholder", resourceCulture);
            }
        }

        public static string JobFilePathPlaceholder {
            get {
                return ResourceManager.GetString("JobFilePathPlaceholder", resourceCulture);
            }
        }

        public static string JobFileType {
            get {
                return ResourceManager.GetString("JobFileType", resourceCulture);
            }
        }

        public static string JobGroupAbFilter {
            get {
                return ResourceManager.GetString("JobGroupAbFilter", resourceCulture);
            }
        }

        public static string JobGroupAbFilterEdit {
            get {
                return ResourceManager.GetString("JobGroupAbFilterEdit", resourceCulture);
            }
        }

        public static string JobIsActive {
            get {
                return ResourceManager.GetString("JobIsActive", resourceCulture);
            }
        }

        public static string JobLinkedSubscriber {
            get {
                return ResourceManager.GetString("JobLinkedSubscriber", resourceCulture);
            }
        }

        public static string JobMailAdmin {
            get {
                return ResourceManager.GetString("JobMailAdmin", resourceCulture);
            }
        }

        public static string JobMailPlaceholder {
            get {
                return ResourceManager.GetString("JobMailPlaceholder", resourceCulture);
            }
        }

        public static string JobMailSubject {
            get {
                return ResourceManager.GetString("JobMailSubject", resourceCulture);
            }
        }

        public static string JobMailSubjectPlaceholder {
            get {
                return ResourceManager.GetString("JobMailSubjectPlaceholder", resourceCulture);
            }
        }

        public static string JobMailTitle {
            get {
                return ResourceManager.GetString("JobMailTitle", resourceCulture);
            }
        }

        public static string JobMailUser {
            get {
                return ResourceManager.GetString("JobMailUser", resourceCulture);
            }
        }

        public static string JobNewCurProf {
            get {
                return ResourceManager.GetString("JobNewCurProf", resourceCulture);
            }
        }

        public static string JobNewTitle {
            get {
                return ResourceManager.GetString("JobNewTitle", resourceCulture);
            }
        }

        public static string JobNoFilter {
            get {
                return ResourceManager.GetString("JobNoFilter", resourceCulture);
            }
        }

        public static string JobPathToAdobe {
            get {
                return ResourceManager.GetString("JobPathToAdobe", resourceCulture);
            }
        }

        public static string JobPathToAdobePlcaholder {
            get {
                return ResourceManager.GetString("JobPathToAdobePlcaholder", resourceCulture);
            }
        }
        
        public static string JobPeriodDaily {
            get {
                return ResourceManager.GetString("JobPeriodDaily", resourceCulture);
            }
        }

        public static string JobPeriodHour {
            get {
                return ResourceManager.GetString("JobPeriodHour", resourceCulture);
            }
        }

        public static string JobPeriodMinute {
            get {
                return ResourceManager.GetString("JobPeriodMinute", resourceCulture);
            }
        }

        public static string JobPeriodMonthly {
            get {
                return ResourceManager.GetString("JobPeriodMonthly", resourceCulture);
            }
        }

        public static string JobPeriodOnce {
            get {
                return ResourceManager.GetString("JobPeriodOnce", resourceCulture);
            }
        }

        public static string JobPeriodOnStart {
            get {
                return ResourceManager.GetString("JobPeriodOnStart", resourceCulture);
            }
        }

        public static string JobPeriodWeekly {
            get {
                return ResourceManager.GetString("JobPeriodWeekly", resourceCulture);
            }
        }

        public static string JobPeriodYear {
            get {
                return ResourceManager.GetString("JobPeriodYear", resourceCulture);
            }
        }

        public static string JobPrileNamePlaceholder {
            get {
                return ResourceManager.GetString("JobPrileNamePlaceholder", resourceCulture);
            }
        }

        public static string JobPrinterList {
            get {
                return ResourceManager.GetString("JobPrinterList", resourceCulture);
            }
        }

        public static string JobPrinterSettingsAlert {
            get {
                return ResourceManager.GetString("JobPrinterSettingsAlert", resourceCulture);
            }
        }

        public static string JobPrintFileType {
            get {
                return ResourceManager.GetString("JobPrintFileType", resourceCulture);
            }
        }

        public static string JobPrintSettings {
            get {
                return ResourceManager.GetString("JobPrintSettings", resourceCulture);
            }
        }

        public static string JobProfileEditAdd {
            get {
                return ResourceManager.GetString("JobProfileEditAdd", resourceCulture);
            }
        }

        public static string JobProfileImportTitle {
            get {
                return ResourceManager.GetString("JobProfileImportTitle", resourceCulture);
            }
        }

        public static string JobProfileName {
            get {
                return ResourceManager.GetString("JobProfileName", resourceCulture);
            }
        }

        public static string JobProfileSave {
            get {
                return ResourceManager.GetString("JobProfileSave", resourceCulture);
            }
        }

        public static string JobProxyServer {
            get {
                return ResourceManager.GetString("JobProxyServer", resourceCulture);
            }
        }

        public static string JobProxyServerPlcaholder {
            get {
                return ResourceManager.GetString("JobProxyServerPlcaholder", resourceCulture);
            }
        }

        public static string JobReportsAva {
            get {
                return ResourceManager.GetString("JobReportsAva", resourceCulture);
            }
        }

        public static string JobReportSource {
            get {
                return ResourceManager.GetString("JobReportSource", resourceCulture);
            }
        }

        public static string JobReportVars {
            get {
                return ResourceManager.GetString("JobReportVars", resourceCulture);
            }
        }

        public static string JobReportVarValue {
            get {
                return ResourceManager.GetString("JobReportVarValue", resourceCulture);
            }
        }

        public static string Jobs_cantdo {
            get {
                return ResourceManager.GetString("Jobs_cantdo", resourceCulture);
            }
        }

        public static string JobSaveAs {
            get {
                return ResourceManager.GetString("JobSaveAs", resourceCulture);
            }
        }

        public static string JobSaveError {
            get {
                return ResourceManager.GetString("JobSaveError", resourceCulture);
            }
        }

        public static string JobSelectLinkedTitle {
            get {
                return ResourceManager.GetString("JobSelectLinkedTitle", resourceCulture);
            }
        }

        public static string JobSelectReportTitle {
            get {
                return ResourceManager.GetString("JobSelectReportTitle", resourceCulture);
            }
        }

        public static string JobSeparateReports {
            get {
                return ResourceManager.GetString("JobSeparateReports", resourceCulture);
            }
        }

        public static string JobsMenu_List {
            get {
                return ResourceManager.GetString("JobsMenu_List", resourceCulture);
            }
        }

        public static string JobsMenu_Log {
            get {
                return ResourceManager.GetString("JobsMenu_Log", resourceCulture);
            }
        }

        public static string JobSQLAuth {
            get {
                return ResourceManager.GetString("JobSQLAuth", resourceCulture);
            }
        }

        public static string JobSQLAuthSQL {
            get {
                return ResourceManager.GetString("JobSQLAuthSQL", resourceCulture);
            }
        }

        public static string JobSQLAuthWin {
            get {
                return ResourceManager.GetString("JobSQLAuthWin", resourceCulture);
            }
        }

        public static string JobSQLServerName {
            get {
                return ResourceManager.GetString("JobSQLServerName", resourceCulture);
            }
        }

        public static string JobSQLServerNamePlaceholder {
            get {
                return ResourceManager.GetString("JobSQLServerNamePlaceholder", resourceCulture);
            }
        }

        public static string JobSQLUserName {
            get {
                return ResourceManager.GetString("JobSQLUserName", resourceCulture);
            }
        }

        public static string JobSQLUserNamePlaceholder {
            get {
                return ResourceManager.GetString("JobSQLUserNamePlaceholder", resourceCulture);
            }
        }

        public static string JobStatusQueued {
            get {
                return ResourceManager.GetString("JobStatusQueued", resourceCulture);
            }
        }
        
        public static string JobStatusStart {
            get {
                return ResourceManager.GetString("JobStatusStart", resourceCulture);
            }
        }

        public static string JobStatusStop {
            get {
                return ResourceManager.GetString("JobStatusStop", resourceCulture);
            }
        }

        public static string JobSvcBtnInstall {
            get {
                return ResourceManager.GetString("JobSvcBtnInstall", resourceCulture);
            }
        }

        public static string JobSvcBtnRunSvc {
            get {
                return ResourceManager.GetString("JobSvcBtnRunSvc", resourceCulture);
            }
        }

        public static string JobSvcBtnStopSvc {
            get {
                return ResourceManager.GetString("JobSvcBtnStopSvc", resourceCulture);
            }
        }

        public static string JobSvcBtnUninstall {
            get {
                return ResourceManager.GetString("JobSvcBtnUninstall", resourceCulture);
            }
        }

        public static string JobSvcCleanLog {
            get {
                return ResourceManager.GetString("JobSvcCleanLog", resourceCulture);
            }
        }

        public static string JobSvcConf {
            get {
                return ResourceManager.GetString("JobSvcConf", resourceCulture);
            }
        }

        public static string JobSvcExecution {
            get {
                return ResourceManager.GetString("JobSvcExecution", resourceCulture);
            }
        }

        public static string JobSvcNotInstalled {
            get {
                return ResourceManager.GetString("JobSvcNotInstalled", resourceCulture);
            }
        }

        public static string JobSvcNotInstalledClickHere {
            get {
                return ResourceManager.GetString("JobSvcNotInstalledClickHere", resourceCulture);
            }
        }

        public static string JobSvcNotInstalledToGoSettings {
            get {
                return ResourceManager.GetString("JobSvcNotInstalledToGoSettings", resourceCulture);
            }
        }

        public static string JobSvcNotRunning {
            get {
                return ResourceManager.GetString("JobSvcNotRunning", resourceCulture);
            }
        }

        public static string JobSvcStatus {
            get {
                return ResourceManager.GetString("JobSvcStatus", resourceCulture);
            }
        }

        public static string JobUseProxy {
            get {
                return ResourceManager.GetString("JobUseProxy", resourceCulture);
            }
        }

        public static string JobUserAcc {
            get {
                return ResourceManager.GetString("JobUserAcc", resourceCulture);
            }
        }

        public static string JobUserAccPlaceholder {
            get {
                return ResourceManager.GetString("JobUserAccPlaceholder", resourceCulture);
            }
        }

        public static string JobUserPass {
            get {
                return ResourceManager.GetString("JobUserPass", resourceCulture);
            }
        }

        public static string JobUserPassPlaceholder {
            get {
                return ResourceManager.GetString("JobUserPassPlaceholder", resourceCulture);
            }
        }

        public static string JobUseSystemAcc {
            get {
                return ResourceManager.GetString("JobUseSystemAcc", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyAcroRd {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyAcroRd", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyArchiveName {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyArchiveName", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyBackName {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyBackName", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyEXE {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyEXE", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyLinked {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyLinked", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyPrinter {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyPrinter", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyProfile {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyProfile", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptyReportName {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptyReportName", resourceCulture);
            }
        }

        public static string JobValidateReport_EmptySavingReportName {
            get {
                return ResourceManager.GetString("JobValidateReport_EmptySavingReportName", resourceCulture);
            }
        }

        public static string JobValidateReport_EXEExt {
            get {
                return ResourceManager.GetString("JobValidateReport_EXEExt", resourceCulture);
            }
        }

        public static string JobValidateReport_EXEMiss {
            get {
                return ResourceManager.GetString("JobValidateReport_EXEMiss", resourceCulture);
            }
        }

        public static string JobValidateReport_MissingProdile {
            get {
                return ResourceManager.GetString("JobValidateReport_MissingProdile", resourceCulture);
            }
        }

        public static string JobValidateReport_PathNotExists {
            get {
                return ResourceManager.GetString("JobValidateReport_PathNotExists", resourceCulture);
            }
        }

        public static string JobValidateReport_WrongAcroRd {
            get {
                return ResourceManager.GetString("JobValidateReport_WrongAcroRd", resourceCulture);
            }
        }

        public static string JobVarType {
            get {
                return ResourceManager.GetString("JobVarType", resourceCulture);
            }
        }

        public static string JobVisisbleToSubs {
            get {
                return ResourceManager.GetString("JobVisisbleToSubs", resourceCulture);
            }
        }

        public static string JuridicalPerson {
            get {
                return ResourceManager.GetString("JuridicalPerson", resourceCulture);
            }
        }

        public static string KB {
            get {
                return ResourceManager.GetString("KB", resourceCulture);
            }
        }

        public static string KeyDescription {
            get {
                return ResourceManager.GetString("KeyDescription", resourceCulture);
            }
        }

        public static string KeyExpirationSoon {
            get {
                return ResourceManager.GetString("KeyExpirationSoon", resourceCulture);
            }
        }

        public static string KeyExpirationSoonMessagePart1 {
            get {
                return ResourceManager.GetString("KeyExpirationSoonMessagePart1", resourceCulture);
            }
        }

        public static string KeyExpirationSoonMessagePart2 {
            get {
                return ResourceManager.GetString("KeyExpirationSoonMessagePart2", resourceCulture);
            }
        }

        public static string KeyFeaturesX0X1X2 {
            get {
                return ResourceManager.GetString("KeyFeaturesX0X1X2", resourceCulture);
            }
        }

        public static string LandlinePhone {
            get {
                return ResourceManager.GetString("LandlinePhone", resourceCulture);
            }
        }

        public static string Landscape {
            get {
                return ResourceManager.GetString("Landscape", resourceCulture);
            }
        }

        public static string LanguageSign {
            get {
                return ResourceManager.GetString("LanguageSign", resourceCulture);
            }
        }

        public static string Last {
            get {
                return ResourceManager.GetString("Last", resourceCulture);
            }
        }

        public static string LastCall {
            get {
                return ResourceManager.GetString("LastCall", resourceCulture);
            }
        }

        public static string LastCallsDesc {
            get {
                return ResourceManager.GetString("LastCallsDesc", resourceCulture);
            }
        }

        public static string LastCDR {
            get {
                return ResourceManager.GetString("LastCDR", resourceCulture);
            }
        }

        public static string LastDate {
            get {
                return ResourceManager.GetString("LastDate", resourceCulture);
            }
        }

        public static string LastDatePlaceholder {
            get {
                return ResourceManager.GetString("LastDatePlaceholder", resourceCulture);
            }
        }

        public static string LastId {
            get {
                return ResourceManager.GetString("LastId", resourceCulture);
            }
        }

        public static string LastIdDate {
            get {
                return ResourceManager.GetString("LastIdDate", resourceCulture);
            }
        }

        public static string LastIdDatePlaceholder {
            get {
                return ResourceManager.GetString("LastIdDatePlaceholder", resourceCulture);
            }
        }

        public static string LastIdPlaceholder {
            get {
                return ResourceManager.GetString("LastIdPlaceholder", resourceCulture);
            }
        }

        public static string LastName {
            get {
                return ResourceManager.GetString("LastName", resourceCulture);
            }
        }

        public static string LastNewsArticleMore {
            get {
                return ResourceManager.GetString("LastNewsArticleMore", resourceCulture);
            }
        }

        public static string LastNewsArticleNoNews {
            get {
                return ResourceManager.GetString("LastNewsArticleNoNews", resourceCulture);
            }
        }

        public static string LastPaymentDate {
            get {
                return ResourceManager.GetString("LastPaymentDate", resourceCulture);
            }
        }

        public static string LastReport {
            get {
                return ResourceManager.GetString("LastReport", resourceCulture);
            }
        }

        public static string LastServerVersion {
            get {
                return ResourceManager.GetString("LastServerVersion", resourceCulture);
            }
        }

        public static string LastSubscriber {
            get {
                return ResourceManager.GetString("LastSubscriber", resourceCulture);
            }
        }

        public static string LastUpdateDownloadIt {
            get {
                return ResourceManager.GetString("LastUpdateDownloadIt", resourceCulture);
            }
        }

        public static string LastUpdateNewVersion {
            get {
                return ResourceManager.GetString("LastUpdateNewVersion", resourceCulture);
            }
        }

        public static string LastUpdateUseLatest {
            get {
                return ResourceManager.GetString("LastUpdateUseLatest", resourceCulture);
            }
        }

        public static string LastVersion {
            get {
                return ResourceManager.GetString("LastVersion", resourceCulture);
            }
        }

        public static string LastWebVersion {
            get {
                return ResourceManager.GetString("LastWebVersion", resourceCulture);
            }
        }

        public static string Launch {
            get {
                return ResourceManager.GetString("Launch", resourceCulture);
            }
        }

        public static string LeaveEmptyPassword {
            get {
                return ResourceManager.GetString("LeaveEmptyPassword", resourceCulture);
            }
        }

        public static string Lenght {
            get {
                return ResourceManager.GetString("Lenght", resourceCulture);
            }
        }

        public static string LenghtPlaceholder {
            get {
                return ResourceManager.GetString("LenghtPlaceholder", resourceCulture);
            }
        }

        public static string Length {
            get {
                return ResourceManager.GetString("Length", resourceCulture);
            }
        }

        public static string License {
            get {
                return ResourceManager.GetString("License", resourceCulture);
            }
        }

        public static string LicenseClickHere {
            get {
                return ResourceManager.GetString("LicenseClickHere", resourceCulture);
            }
        }

        public static string LicenseInfo {
            get {
                return ResourceManager.GetString("LicenseInfo", resourceCulture);
            }
        }

        public static string LicenseIsNotValid {
            get {
                return ResourceManager.GetString("LicenseIsNotValid", resourceCulture);
            }
        }

        public static string LicenseNewVersionPart1 {
            get {
                return ResourceManager.GetString("LicenseNewVersionPart1", resourceCulture);
            }
        }

        public static string LicenseNewVersionPart2 {
            get {
                return ResourceManager.GetString("LicenseNewVersionPart2", resourceCulture);
            }
        }

        public static string LicenseOverflow {
            get {
                return ResourceManager.GetString("LicenseOverflow", resourceCulture);
            }
        }

        public static string LicenseOverflowMsgPart1 {
            get {
                return ResourceManager.GetString("LicenseOverflowMsgPart1", resourceCulture);
            }
        }

        public static string LicenseOverflowMsgPart2 {
            get {
                return ResourceManager.GetString("LicenseOverflowMsgPart2", resourceCulture);
            }
        }

        public static string LicenseReachedLimit {
            get {
                return ResourceManager.GetString("LicenseReachedLimit", resourceCulture);
            }
        }

        public static string LicenseServerError {
            get {
                return ResourceManager.GetString("LicenseServerError", resourceCulture);
            }
        }

        public static string LicenseSupportExpirePart1 {
            get {
                return ResourceManager.GetString("LicenseSupportExpirePart1", resourceCulture);
            }
        }

        public static string LicenseSupportExpirePart2 {
            get {
                return ResourceManager.GetString("LicenseSupportExpirePart2", resourceCulture);
            }
        }

        public static string LicenseTerms {
            get {
                return ResourceManager.GetString("LicenseTerms", resourceCulture);
            }
        }

        public static string LicenseToDownload {
            get {
                return ResourceManager.GetString("LicenseToDownload", resourceCulture);
            }
        }

        public static string LicenseToRenew {
            get {
                return ResourceManager.GetString("LicenseToRenew", resourceCulture);
            }
        }

        public static string LicenseUsage {
            get {
                return ResourceManager.GetString("LicenseUsage", resourceCulture);
            }
        }

        public static string LicenseUsed {
            get {
                return ResourceManager.GetString("LicenseUsed", resourceCulture);
            }
        }

        public static string LicenseViolatingTerms {
            get {
                return ResourceManager.GetString("LicenseViolatingTerms", resourceCulture);
            }
        }

        public static string Like {
            get {
                return ResourceManager.GetString("Like", resourceCulture);
            }
        }

        public static string LimitSubscribersByBalance {
            get {
                return ResourceManager.GetString("LimitSubscribersByBalance", resourceCulture);
            }
        }

        public static string LimitType {
            get {
                return ResourceManager.GetString("LimitType", resourceCulture);
            }
        }

        public static string LinkedAbonentSource {
            get {
                return ResourceManager.GetString("LinkedAbonentSource", resourceCulture);
            }
        }

        public static string LinkedDate {
            get {
                return ResourceManager.GetString("LinkedDate", resourceCulture);
            }
        }

        public static string LinkedPBXSearch {
            get {
                return ResourceManager.GetString("LinkedPBXSearch", resourceCulture);
            }
        }

        public static string LinkedPBXSearchFound {
            get {
                return ResourceManager.GetString("LinkedPBXSearchFound", resourceCulture);
            }
        }

        public static string LinkedPBXSearchNotFound {
            get {
                return ResourceManager.GetString("LinkedPBXSearchNotFound", resourceCulture);
            }
        }

        public static string Links {
            get {
                return ResourceManager.GetString("Links", resourceCulture);
            }
        }

        public static string LiqPayPrivateKey {
            get {
                return ResourceManager.GetString("LiqPayPrivateKey", resourceCulture);
            }
        }

        public static string LiqPayPrivateKeyPlaceholder {
            get {
                return ResourceManager.GetString("LiqPayPrivateKeyPlaceholder", resourceCulture);
            }
        }

        public static string LiqPayPublicKey {
            get {
                return ResourceManager.GetString("LiqPayPublicKey", resourceCulture);
            }
        }

        public static string LiqPayPublicKeyPlaceholder {
            get {
                return ResourceManager.GetString("LiqPayPublicKeyPlaceholder", resourceCulture);
            }
        }

        public static string LiqPaySignatureError {
            get {
                return ResourceManager.GetString("LiqPaySignatureError", resourceCulture);
            }
        }

        public static string ListDN {
            get {
                return ResourceManager.GetString("ListDN", resourceCulture);
            }
        }

        public static string ListenPorts {
            get {
                return ResourceManager.GetString("ListenPorts", resourceCulture);
            }
        }

        public static string ListenPortsPlaceholder {
            get {
                return ResourceManager.GetString("ListenPortsPlaceholder", resourceCulture);
            }
        }

        public static string ListenPortsTip {
            get {
                return ResourceManager.GetString("ListenPortsTip", resourceCulture);
            }
        }

        public static string Loaded {
            get {
                return ResourceManager.GetString("Loaded", resourceCulture);
            }
        }

        public static string LoadedAllPayments {
            get {
                return ResourceManager.GetString("LoadedAllPayments", resourceCulture);
            }
        }

        public static string LoadedNotAllPayments {
            get {
                return ResourceManager.GetString("LoadedNotAllPayments", resourceCulture);
            }
        }

        public static string LoadFromFile {
            get {
                return ResourceManager.GetString("LoadFromFile", resourceCulture);
            }
        }

        public static string Loading {
            get {
                return ResourceManager.GetString("Loading", resourceCulture);
            }
        }

        public static string LoadingConfiguration {
            get {
                return ResourceManager.GetString("LoadingConfiguration", resourceCulture);
            }
        }

        public static string LoadingObservers {
            get {
                return ResourceManager.GetString("LoadingObservers", resourceCulture);
            }
        }

        public static string LoadingScripts {
            get {
                return ResourceManager.GetString("LoadingScripts", resourceCulture);
            }
        }

        public static string LocalFolder {
            get {
                return ResourceManager.GetString("LocalFolder", resourceCulture);
            }
        }

        public static string Locationcodes {
            get {
                return ResourceManager.GetString("Locationcodes", resourceCulture);
            }
        }

        public static string Lock {
            get {
                return ResourceManager.GetString("Lock", resourceCulture);
            }
        }

        public static string LockMonth {
            get {
                return ResourceManager.GetString("LockMonth", resourceCulture);
            }
        }

        public static string LogIn {
            get {
                return ResourceManager.GetString("LogIn", resourceCulture);
            }
        }

        public static string LoginAttempts {
            get {
                return ResourceManager.GetString("LoginAttempts", resourceCulture);
            }
        }

        public static string LoginAttemptsPlaceholder {
            get {
                return ResourceManager.GetString("LoginAttemptsPlaceholder", resourceCulture);
            }
        }

        public static string LoginLeft {
            get {
                return ResourceManager.GetString("LoginLeft", resourceCulture);
            }
        }

        public static string LoginRequest {
            get {
                return ResourceManager.GetString("LoginRequest", resourceCulture);
            }
        }

        public static string LoginSettingsTitle {
            get {
                return ResourceManager.GetString("LoginSettingsTitle", resourceCulture);
            }
        }

        public static string LogInToStartYourSession {
            get {
                return ResourceManager.GetString("LogInToStartYourSession", resourceCulture);
            }
        }

        public static string LogLevel {
            get {
                return ResourceManager.GetString("LogLevel", resourceCulture);
            }
        }

        public static string LogLevel_Advice {
            get {
                return ResourceManager.GetString("LogLevel_Advice", resourceCulture);
            }
        }

        public static string LogLevel_Caution {
            get {
                return ResourceManager.GetString("LogLevel_Caution", resourceCulture);
            }
        }

        public static string LogLevel_CriticalError {
            get {
                return ResourceManager.GetString("LogLevel_CriticalError", resourceCulture);
            }
        }

        public static string LogLevel_Debug {
            get {
                return ResourceManager.GetString("LogLevel_Debug", resourceCulture);
            }
        }

        public static string LogLevel_Error {
            get {
                return ResourceManager.GetString("LogLevel_Error", resourceCulture);
            }
        }

        public static string LogLevel_Info {
            get {
                return ResourceManager.GetString("LogLevel_Info", resourceCulture);
            }
        }

        public static string LogLevel_Status {
            get {
                return ResourceManager.GetString("LogLevel_Status", resourceCulture);
            }
        }

        public static string LogLevelsAdvice {
            get {
                return ResourceManager.GetString("LogLevelsAdvice", resourceCulture);
            }
        }

        public static string LogLevelsCriticalError {
            get {
                return ResourceManager.GetString("LogLevelsCriticalError", resourceCulture);
            }
        }

        public static string LogLevelsDebug {
            get {
                return ResourceManager.GetString("LogLevelsDebug", resourceCulture);
            }
        }

        public static string LogLevelsError {
            get {
                return ResourceManager.GetString("LogLevelsError", resourceCulture);
            }
        }

        public static string LogLevelsInfo {
            get {
                return ResourceManager.GetString("LogLevelsInfo", resourceCulture);
            }
        }

        public static string LogLevelsStatus {
            get {
                return ResourceManager.GetString("LogLevelsStatus", resourceCulture);
            }
        }

        public static string LogLevelsWarning {
            get {
                return ResourceManager.GetString("LogLevelsWarning", resourceCulture);
            }
        }

        public static string LogLevelTitle {
            get {
                return ResourceManager.GetString("LogLevelTitle", resourceCulture);
            }
        }

        public static string LogonAs {
            get {
                return ResourceManager.GetString("LogonAs", resourceCulture);
            }
        }

        public static string LogOut {
            get {
                return ResourceManager.GetString("LogOut", resourceCulture);
            }
        }

        public static string LogsFolder {
            get {
                return ResourceManager.GetString("LogsFolder", resourceCulture);
            }
        }

        public static string LogsFolderPlaceholder {
            get {
                return ResourceManager.GetString("LogsFolderPlaceholder", resourceCulture);
            }
        }

        public static string LostFullAccessMsg {
            get {
                return ResourceManager.GetString("LostFullAccessMsg", resourceCulture);
            }
        }

        public static string MachineLearningAndAI {
            get {
                return ResourceManager.GetString("MachineLearningAndAI", resourceCulture);
            }
        }

        public static string MailText {
            get {
                return ResourceManager.GetString("MailText", resourceCulture);
            }
        }

        public static string MailTextPlaceholder {
            get {
                return ResourceManager.GetString("MailTextPlaceholder", resourceCulture);
            }
        }

        public static string MAIN_NAVIGATION {
            get {
                return ResourceManager.GetString("MAIN_NAVIGATION", resourceCulture);
            }
        }

        public static string MainCurrencyNotSelected {
            get {
                return ResourceManager.GetString("MainCurrencyNotSelected", resourceCulture);
            }
        }

        public static string MainLineColor {
            get {
                return ResourceManager.GetString("MainLineColor", resourceCulture);
            }
        }

        public static string MainTargetCurrencyMode {
            get {
                return ResourceManager.GetString("MainTargetCurrencyMode", resourceCulture);
            }
        }

        public static string MainTelephone {
            get {
                return ResourceManager.GetString("MainTelephone", resourceCulture);
            }
        }

        public static string MakeNonPublicBtn {
            get {
                return ResourceManager.GetString("MakeNonPublicBtn", resourceCulture);
            }
        }

        public static string MakeNonPublicMsg {
            get {
                return ResourceManager.GetString("MakeNonPublicMsg", resourceCulture);
            }
        }

        public static string MakePublicBtn {
            get {
                return ResourceManager.GetString("MakePublicBtn", resourceCulture);
            }
        }
    }
}
