namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {
        
        public static string RenameDocType {
            get {
                return ResourceManager.GetString("RenameDocType", resourceCulture);
            }
        }
        
        public static string ReplaceCurrentRatePlan {
            get {
                return ResourceManager.GetString("ReplaceCurrentRatePlan", resourceCulture);
            }
        }
        
        public static string ReplaceCurrentRatePlanDescription {
            get {
                return ResourceManager.GetString("ReplaceCurrentRatePlanDescription", resourceCulture);
            }
        }
        
        public static string ReplaceDocMsg {
            get {
                return ResourceManager.GetString("ReplaceDocMsg", resourceCulture);
            }
        }
        
        public static string ReplaceDocTitle {
            get {
                return ResourceManager.GetString("ReplaceDocTitle", resourceCulture);
            }
        }
        
        public static string ReplaceFile {
            get {
                return ResourceManager.GetString("ReplaceFile", resourceCulture);
            }
        }
        
        public static string ReplaceSelectedRatePlan {
            get {
                return ResourceManager.GetString("ReplaceSelectedRatePlan", resourceCulture);
            }
        }
        
        public static string ReplaceSelectedRatePlanDescription {
            get {
                return ResourceManager.GetString("ReplaceSelectedRatePlanDescription", resourceCulture);
            }
        }
        
        public static string Replaceto {
            get {
                return ResourceManager.GetString("Replaceto", resourceCulture);
            }
        }
        
        public static string ReplaceToPlaceholder {
            get {
                return ResourceManager.GetString("ReplaceToPlaceholder", resourceCulture);
            }
        }
        
        public static string Report {
            get {
                return ResourceManager.GetString("Report", resourceCulture);
            }
        }
        
        public static string ReportConstant {
            get {
                return ResourceManager.GetString("ReportConstant", resourceCulture);
            }
        }
        
        public static string ReportingAction {
            get {
                return ResourceManager.GetString("ReportingAction", resourceCulture);
            }
        }
        
        public static string ReportingAlreadyPublick {
            get {
                return ResourceManager.GetString("ReportingAlreadyPublick", resourceCulture);
            }
        }
        
        public static string ReportingClickHere {
            get {
                return ResourceManager.GetString("ReportingClickHere", resourceCulture);
            }
        }
        
        public static string ReportingCreateReport {
            get {
                return ResourceManager.GetString("ReportingCreateReport", resourceCulture);
            }
        }
        
        public static string ReportingDescription {
            get {
                return ResourceManager.GetString("ReportingDescription", resourceCulture);
            }
        }
        
        public static string ReportingDispaly {
            get {
                return ResourceManager.GetString("ReportingDispaly", resourceCulture);
            }
        }
        
        public static string ReportingGroup {
            get {
                return ResourceManager.GetString("ReportingGroup", resourceCulture);
            }
        }
        
        public static string ReportingGroupAll {
            get {
                return ResourceManager.GetString("ReportingGroupAll", resourceCulture);
            }
        }
        
        public static string ReportingGroupPublick {
            get {
                return ResourceManager.GetString("ReportingGroupPublick", resourceCulture);
            }
        }
        
        public static string ReportingGroupWithoutGroup {
            get {
                return ResourceManager.GetString("ReportingGroupWithoutGroup", resourceCulture);
            }
        }
        
        public static string ReportingHide {
            get {
                return ResourceManager.GetString("ReportingHide", resourceCulture);
            }
        }
        
        public static string ReportingHistory {
            get {
                return ResourceManager.GetString("ReportingHistory", resourceCulture);
            }
        }
        
        public static string ReportingLink {
            get {
                return ResourceManager.GetString("ReportingLink", resourceCulture);
            }
        }
        
        public static string ReportingModifyDate {
            get {
                return ResourceManager.GetString("ReportingModifyDate", resourceCulture);
            }
        }
        
        public static string ReportingModifyDate2 {
            get {
                return ResourceManager.GetString("ReportingModifyDate2", resourceCulture);
            }
        }
        
        public static string ReportingNewReport {
            get {
                return ResourceManager.GetString("ReportingNewReport", resourceCulture);
            }
        }
        
        public static string ReportingOpenInNewWindow {
            get {
                return ResourceManager.GetString("ReportingOpenInNewWindow", resourceCulture);
            }
        }
        
        public static string ReportingOpenLog {
            get {
                return ResourceManager.GetString("ReportingOpenLog", resourceCulture);
            }
        }
        
        public static string ReportingPeriod {
            get {
                return ResourceManager.GetString("ReportingPeriod", resourceCulture);
            }
        }
        
        public static string ReportingPeriodCustom {
            get {
                return ResourceManager.GetString("ReportingPeriodCustom", resourceCulture);
            }
        }
        
        public static string ReportingPeriodMonth {
            get {
                return ResourceManager.GetString("ReportingPeriodMonth", resourceCulture);
            }
        }
        
        public static string ReportingPeriodNoPeriod {
            get {
                return ResourceManager.GetString("ReportingPeriodNoPeriod", resourceCulture);
            }
        }
        
        public static string ReportingPeriodYear {
            get {
                return ResourceManager.GetString("ReportingPeriodYear", resourceCulture);
            }
        }
        
        public static string ReportingPublicMsg {
            get {
                return ResourceManager.GetString("ReportingPublicMsg", resourceCulture);
            }
        }
        
        public static string ReportingRdlcType {
            get {
                return ResourceManager.GetString("ReportingRdlcType", resourceCulture);
            }
        }
        
        public static string ReportingReportFormat {
            get {
                return ResourceManager.GetString("ReportingReportFormat", resourceCulture);
            }
        }
        
        public static string ReportingRunReport {
            get {
                return ResourceManager.GetString("ReportingRunReport", resourceCulture);
            }
        }
        
        public static string ReportingSaveAs {
            get {
                return ResourceManager.GetString("ReportingSaveAs", resourceCulture);
            }
        }
        
        public static string ReportingScale {
            get {
                return ResourceManager.GetString("ReportingScale", resourceCulture);
            }
        }
        
        public static string ReportingScreenshot {
            get {
                return ResourceManager.GetString("ReportingScreenshot", resourceCulture);
            }
        }
        
        public static string ReportingShare {
            get {
                return ResourceManager.GetString("ReportingShare", resourceCulture);
            }
        }
        
        public static string ReportingShow {
            get {
                return ResourceManager.GetString("ReportingShow", resourceCulture);
            }
        }
        
        public static string ReportingUnPublicMsg {
            get {
                return ResourceManager.GetString("ReportingUnPublicMsg", resourceCulture);
            }
        }
        
        public static string ReportingUnShare {
            get {
                return ResourceManager.GetString("ReportingUnShare", resourceCulture);
            }
        }
        
        public static string ReportLanguageError {
            get {
                return ResourceManager.GetString("ReportLanguageError", resourceCulture);
            }
        }
        
        public static string ReportList {
            get {
                return ResourceManager.GetString("ReportList", resourceCulture);
            }
        }
        
        public static string ReportManagerDescription {
            get {
                return ResourceManager.GetString("ReportManagerDescription", resourceCulture);
            }
        }
        
        public static string ReportName {
            get {
                return ResourceManager.GetString("ReportName", resourceCulture);
            }
        }
        
        public static string ReportNameParametersDesc {
            get {
                return ResourceManager.GetString("ReportNameParametersDesc", resourceCulture);
            }
        }
        
        public static string ReportNotExists {
            get {
                return ResourceManager.GetString("ReportNotExists", resourceCulture);
            }
        }
        
        public static string ReportNotExistsDesc1 {
            get {
                return ResourceManager.GetString("ReportNotExistsDesc1", resourceCulture);
            }
        }
        
        public static string ReportNotExistsDesc2 {
            get {
                return ResourceManager.GetString("ReportNotExistsDesc2", resourceCulture);
            }
        }
        
        public static string ReportQueuedMessage {
            get {
                return ResourceManager.GetString("ReportQueuedMessage", resourceCulture);
            }
        }
        
        public static string Reports {
            get {
                return ResourceManager.GetString("Reports", resourceCulture);
            }
        }
        
        public static string ReportsAccess {
            get {
                return ResourceManager.GetString("ReportsAccess", resourceCulture);
            }
        }
        
        public static string ReportTaskFail {
            get {
                return ResourceManager.GetString("ReportTaskFail", resourceCulture);
            }
        }
        
        public static string ReportTaskInProcessing {
            get {
                return ResourceManager.GetString("ReportTaskInProcessing", resourceCulture);
            }
        }
        
        public static string ReportTaskInQueue {
            get {
                return ResourceManager.GetString("ReportTaskInQueue", resourceCulture);
            }
        }
        
        public static string ReportTaskSuccess {
            get {
                return ResourceManager.GetString("ReportTaskSuccess", resourceCulture);
            }
        }
        
        public static string RequestActivation {
            get {
                return ResourceManager.GetString("RequestActivation", resourceCulture);
            }
        }
        
        public static string RequestActivationDescription {
            get {
                return ResourceManager.GetString("RequestActivationDescription", resourceCulture);
            }
        }
        
        public static string RequestBody {
            get {
                return ResourceManager.GetString("RequestBody", resourceCulture);
            }
        }
        
        public static string RequestTrialActivation {
            get {
                return ResourceManager.GetString("RequestTrialActivation", resourceCulture);
            }
        }
        
        public static string RequestTrialActivationDescription {
            get {
                return ResourceManager.GetString("RequestTrialActivationDescription", resourceCulture);
            }
        }
        
        public static string RequiredField {
            get {
                return ResourceManager.GetString("RequiredField", resourceCulture);
            }
        }
        
        public static string RequiredFields {
            get {
                return ResourceManager.GetString("RequiredFields", resourceCulture);
            }
        }
        
        public static string Requisites {
            get {
                return ResourceManager.GetString("Requisites", resourceCulture);
            }
        }
        
        public static string Reset {
            get {
                return ResourceManager.GetString("Reset", resourceCulture);
            }
        }
        
        public static string ResetGrouping {
            get {
                return ResourceManager.GetString("ResetGrouping", resourceCulture);
            }
        }
        
        public static string ResetGroupingMsg {
            get {
                return ResourceManager.GetString("ResetGroupingMsg", resourceCulture);
            }
        }
        
        public static string ResetHistory {
            get {
                return ResourceManager.GetString("ResetHistory", resourceCulture);
            }
        }
        
        public static string ResetPass {
            get {
                return ResourceManager.GetString("ResetPass", resourceCulture);
            }
        }
        
        public static string ResetPersonalCost {
            get {
                return ResourceManager.GetString("ResetPersonalCost", resourceCulture);
            }
        }
        
        public static string ResetPersonalCostMsg {
            get {
                return ResourceManager.GetString("ResetPersonalCostMsg", resourceCulture);
            }
        }
        
        public static string ResetSelected {
            get {
                return ResourceManager.GetString("ResetSelected", resourceCulture);
            }
        }
        
        public static string RespectTimeZone {
            get {
                return ResourceManager.GetString("RespectTimeZone", resourceCulture);
            }
        }
        
        public static string ResponseFormat {
            get {
                return ResourceManager.GetString("ResponseFormat", resourceCulture);
            }
        }
        
        public static string ResponseFormatDescription {
            get {
                return ResourceManager.GetString("ResponseFormatDescription", resourceCulture);
            }
        }
        
        public static string ResponseSample {
            get {
                return ResourceManager.GetString("ResponseSample", resourceCulture);
            }
        }
        
        public static string ResponsiblePerson {
            get {
                return ResourceManager.GetString("ResponsiblePerson", resourceCulture);
            }
        }
        
        public static string RestartTSMAINMsgPart1 {
            get {
                return ResourceManager.GetString("RestartTSMAINMsgPart1", resourceCulture);
            }
        }
        
        public static string RestartTSMAINMsgPart2 {
            get {
                return ResourceManager.GetString("RestartTSMAINMsgPart2", resourceCulture);
            }
        }
        
        public static string RestoreBtn {
            get {
                return ResourceManager.GetString("RestoreBtn", resourceCulture);
            }
        }
        
        public static string RestoreDatabaseAlert {
            get {
                return ResourceManager.GetString("RestoreDatabaseAlert", resourceCulture);
            }
        }
        
        public static string RestoreDatabasenameAlert {
            get {
                return ResourceManager.GetString("RestoreDatabasenameAlert", resourceCulture);
            }
        }
        
        public static string RestoreDBEmptyNameMsg {
            get {
                return ResourceManager.GetString("RestoreDBEmptyNameMsg", resourceCulture);
            }
        }
        
        public static string RestoreDBPath {
            get {
                return ResourceManager.GetString("RestoreDBPath", resourceCulture);
            }
        }
        
        public static string RestoreDown {
            get {
                return ResourceManager.GetString("RestoreDown", resourceCulture);
            }
        }
        
        public static string RestoreErrorMsg {
            get {
                return ResourceManager.GetString("RestoreErrorMsg", resourceCulture);
            }
        }
        
        public static string RestoreFailMsg {
            get {
                return ResourceManager.GetString("RestoreFailMsg", resourceCulture);
            }
        }
        
        public static string RestoreNewLocationNotFound {
            get {
                return ResourceManager.GetString("RestoreNewLocationNotFound", resourceCulture);
            }
        }
        
        public static string RestoreNotSelectedFiles {
            get {
                return ResourceManager.GetString("RestoreNotSelectedFiles", resourceCulture);
            }
        }
        
        public static string RestorePC {
            get {
                return ResourceManager.GetString("RestorePC", resourceCulture);
            }
        }
        
        public static string RestoreSelectBackups {
            get {
                return ResourceManager.GetString("RestoreSelectBackups", resourceCulture);
            }
        }
        
        public static string RestoreSelectFiles {
            get {
                return ResourceManager.GetString("RestoreSelectFiles", resourceCulture);
            }
        }
        
        public static string RestoreServerExclude {
            get {
                return ResourceManager.GetString("RestoreServerExclude", resourceCulture);
            }
        }
        
        public static string RestoreServerFilesLocation {
            get {
                return ResourceManager.GetString("RestoreServerFilesLocation", resourceCulture);
            }
        }
        
        public static string RestoreServerInclude {
            get {
                return ResourceManager.GetString("RestoreServerInclude", resourceCulture);
            }
        }
        
        public static string RestoreSQLServer {
            get {
                return ResourceManager.GetString("RestoreSQLServer", resourceCulture);
            }
        }
        
        public static string RestoreSuccessMsg {
            get {
                return ResourceManager.GetString("RestoreSuccessMsg", resourceCulture);
            }
        }
        
        public static string RestoreTop {
            get {
                return ResourceManager.GetString("RestoreTop", resourceCulture);
            }
        }
        
        public static string RestoreUploadToServer {
            get {
                return ResourceManager.GetString("RestoreUploadToServer", resourceCulture);
            }
        }
        
        public static string RestoringTitle {
            get {
                return ResourceManager.GetString("RestoringTitle", resourceCulture);
            }
        }
        
        public static string RestrictAbonentName {
            get {
                return ResourceManager.GetString("RestrictAbonentName", resourceCulture);
            }
        }
        
        public static string RestrictAddedToQueue {
            get {
                return ResourceManager.GetString("RestrictAddedToQueue", resourceCulture);
            }
        }
        
        public static string RestrictChangeStatus {
            get {
                return ResourceManager.GetString("RestrictChangeStatus", resourceCulture);
            }
        }
        
        public static string RestrictClass {
            get {
                return ResourceManager.GetString("RestrictClass", resourceCulture);
            }
        }
        
        public static string RestrictClearCharge {
            get {
                return ResourceManager.GetString("RestrictClearCharge", resourceCulture);
            }
        }
        
        public static string Restricted {
            get {
                return ResourceManager.GetString("Restricted", resourceCulture);
            }
        }
        
        public static string RestrictedSubscribers {
            get {
                return ResourceManager.GetString("RestrictedSubscribers", resourceCulture);
            }
        }
        
        public static string RestrictedSubscribersof {
            get {
                return ResourceManager.GetString("RestrictedSubscribersof", resourceCulture);
            }
        }
        
        public static string RestrictGroup {
            get {
                return ResourceManager.GetString("RestrictGroup", resourceCulture);
            }
        }
        
        public static string RestrictionAddError {
            get {
                return ResourceManager.GetString("RestrictionAddError", resourceCulture);
            }
        }
        
        public static string RestrictionClasses {
            get {
                return ResourceManager.GetString("RestrictionClasses", resourceCulture);
            }
        }
        
        public static string RestrictionCleanDebit {
            get {
                return ResourceManager.GetString("RestrictionCleanDebit", resourceCulture);
            }
        }
        
        public static string RestrictionDate {
            get {
                return ResourceManager.GetString("RestrictionDate", resourceCulture);
            }
        }
        
        public static string RestrictionID {
            get {
                return ResourceManager.GetString("RestrictionID", resourceCulture);
            }
        }
        
        public static string Restrictions {
            get {
                return ResourceManager.GetString("Restrictions", resourceCulture);
            }
        }
        
        public static string RestrictionStatus {
            get {
                return ResourceManager.GetString("RestrictionStatus", resourceCulture);
            }
        }
        
        public static string RestrictionStatusEdit {
            get {
                return ResourceManager.GetString("RestrictionStatusEdit", resourceCulture);
            }
        }
        
        public static string RestrictManually {
            get {
                return ResourceManager.GetString("RestrictManually", resourceCulture);
            }
        }
        
        public static string RestrictShowAll {
            get {
                return ResourceManager.GetString("RestrictShowAll", resourceCulture);
            }
        }
        
        public static string RestrictTag {
            get {
                return ResourceManager.GetString("RestrictTag", resourceCulture);
            }
        }
        
        public static string RestrictTagPlaceholder {
            get {
                return ResourceManager.GetString("RestrictTagPlaceholder", resourceCulture);
            }
        }
        
        public static string RestrictType {
            get {
                return ResourceManager.GetString("RestrictType", resourceCulture);
            }
        }
        
        public static string ReverseCallDirection {
            get {
                return ResourceManager.GetString("ReverseCallDirection", resourceCulture);
            }
        }
        
        public static string RightsExtension {
            get {
                return ResourceManager.GetString("RightsExtension", resourceCulture);
            }
        }
        
        public static string RLoginClient {
            get {
                return ResourceManager.GetString("RLoginClient", resourceCulture);
            }
        }
        
        public static string RMUMessage {
            get {
                return ResourceManager.GetString("RMUMessage", resourceCulture);
            }
        }
        
        public static string ROH_Step5 {
            get {
                return ResourceManager.GetString("ROH_Step5", resourceCulture);
            }
        }
        
        public static string ROH_Step51 {
            get {
                return ResourceManager.GetString("ROH_Step51", resourceCulture);
            }
        }
        
        public static string ROH_Step52 {
            get {
                return ResourceManager.GetString("ROH_Step52", resourceCulture);
            }
        }
        
        public static string ROHL_Step1 {
            get {
                return ResourceManager.GetString("ROHL_Step1", resourceCulture);
            }
        }
        
        public static string ROHL_Step2 {
            get {
                return ResourceManager.GetString("ROHL_Step2", resourceCulture);
            }
        }
        
        public static string ROHL_Step3 {
            get {
                return ResourceManager.GetString("ROHL_Step3", resourceCulture);
            }
        }
        
        public static string ROHL_Step4 {
            get {
                return ResourceManager.GetString("ROHL_Step4", resourceCulture);
            }
        }
        
        public static string ROHL_Step6 {
            get {
                return ResourceManager.GetString("ROHL_Step6", resourceCulture);
            }
        }
        
        public static string ROHW_Step1 {
            get {
                return ResourceManager.GetString("ROHW_Step1", resourceCulture);
            }
        }
        
        public static string ROHW_Step2 {
            get {
                return ResourceManager.GetString("ROHW_Step2", resourceCulture);
            }
        }
        
        public static string ROHW_Step3 {
            get {
                return ResourceManager.GetString("ROHW_Step3", resourceCulture);
            }
        }
        
        public static string ROHW_Step4 {
            get {
                return ResourceManager.GetString("ROHW_Step4", resourceCulture);
            }
        }
        
        public static string ROHW_Step6 {
            get {
                return ResourceManager.GetString("ROHW_Step6", resourceCulture);
            }
        }
        
        public static string Role_Admin {
            get {
                return ResourceManager.GetString("Role_Admin", resourceCulture);
            }
        }
        
        public static string Role_Admin_Msg {
            get {
                return ResourceManager.GetString("Role_Admin_Msg", resourceCulture);
            }
        }
        
        public static string Role_DBAdmin {
            get {
                return ResourceManager.GetString("Role_DBAdmin", resourceCulture);
            }
        }
        
        public static string Role_DBAdmin_Msg {
            get {
                return ResourceManager.GetString("Role_DBAdmin_Msg", resourceCulture);
            }
        }
        
        public static string Role_DBUser {
            get {
                return ResourceManager.GetString("Role_DBUser", resourceCulture);
            }
        }
        
        public static string Role_DBUser_Msg {
            get {
                return ResourceManager.GetString("Role_DBUser_Msg", resourceCulture);
            }
        }
        
        public static string Role_User {
            get {
                return ResourceManager.GetString("Role_User", resourceCulture);
            }
        }
        
        public static string Role_User_Msg {
            get {
                return ResourceManager.GetString("Role_User_Msg", resourceCulture);
            }
        }
        
        public static string Rolse_UserR {
            get {
                return ResourceManager.GetString("Rolse_UserR", resourceCulture);
            }
        }
        
        public static string Rolse_UserR_Msg {
            get {
                return ResourceManager.GetString("Rolse_UserR_Msg", resourceCulture);
            }
        }
        
        public static string RootDir {
            get {
                return ResourceManager.GetString("RootDir", resourceCulture);
            }
        }
        
        public static string Route {
            get {
                return ResourceManager.GetString("Route", resourceCulture);
            }
        }
        
        public static string RouteExist {
            get {
                return ResourceManager.GetString("RouteExist", resourceCulture);
            }
        }
        
        public static string RoutesAndGateways {
            get {
                return ResourceManager.GetString("RoutesAndGateways", resourceCulture);
            }
        }
        
        public static string RoutesDontSupport {
            get {
                return ResourceManager.GetString("RoutesDontSupport", resourceCulture);
            }
        }
        
        public static string RoutesTemplate {
            get {
                return ResourceManager.GetString("RoutesTemplate", resourceCulture);
            }
        }
        
        public static string RoutesTemplatePlaceholder {
            get {
                return ResourceManager.GetString("RoutesTemplatePlaceholder", resourceCulture);
            }
        }
        
        public static string Routestrunks {
            get {
                return ResourceManager.GetString("Routestrunks", resourceCulture);
            }
        }
        
        public static string RowDelimiter {
            get {
                return ResourceManager.GetString("RowDelimiter", resourceCulture);
            }
        }
        
        public static string Run {
            get {
                return ResourceManager.GetString("Run", resourceCulture);
            }
        }
        
        public static string RunAllInstallMsg {
            get {
                return ResourceManager.GetString("RunAllInstallMsg", resourceCulture);
            }
        }
        
        public static string RunAllMsg {
            get {
                return ResourceManager.GetString("RunAllMsg", resourceCulture);
            }
        }
        
        public static string Running {
            get {
                return ResourceManager.GetString("Running", resourceCulture);
            }
        }
        
        public static string SACannotBlock {
            get {
                return ResourceManager.GetString("SACannotBlock", resourceCulture);
            }
        }
        
        public static string SACannotDelete {
            get {
                return ResourceManager.GetString("SACannotDelete", resourceCulture);
            }
        }
        
        public static string SACannotEditPart1 {
            get {
                return ResourceManager.GetString("SACannotEditPart1", resourceCulture);
            }
        }
        
        public static string SACannotEditPart2 {
            get {
                return ResourceManager.GetString("SACannotEditPart2", resourceCulture);
            }
        }
        
        public static string SampleFile {
            get {
                return ResourceManager.GetString("SampleFile", resourceCulture);
            }
        }
        
        public static string SandboxMode {
            get {
                return ResourceManager.GetString("SandboxMode", resourceCulture);
            }
        }
        
        public static string Saturday {
            get {
                return ResourceManager.GetString("Saturday", resourceCulture);
            }
        }
        
        public static string Save {
            get {
                return ResourceManager.GetString("Save", resourceCulture);
            }
        }
        
        public static string SaveAllFields {
            get {
                return ResourceManager.GetString("SaveAllFields", resourceCulture);
            }
        }
        
        public static string SaveAllFieldsCisco {
            get {
                return ResourceManager.GetString("SaveAllFieldsCisco", resourceCulture);
            }
        }
        
        public static string SaveAndClose {
            get {
                return ResourceManager.GetString("SaveAndClose", resourceCulture);
            }
        }
        
        public static string SaveAs {
            get {
                return ResourceManager.GetString("SaveAs", resourceCulture);
            }
        }
        
        public static string SaveChangedNumber {
            get {
                return ResourceManager.GetString("SaveChangedNumber", resourceCulture);
            }
        }
        
        public static string SaveChanges {
            get {
                return ResourceManager.GetString("SaveChanges", resourceCulture);
            }
        }
        
        public static string SaveChangesBtn {
            get {
                return ResourceManager.GetString("SaveChangesBtn", resourceCulture);
            }
        }
        
        public static string SaveChangesSuccessedMsg {
            get {
                return ResourceManager.GetString("SaveChangesSuccessedMsg", resourceCulture);
            }
        }
        
        public static string Saved {
            get {
                return ResourceManager.GetString("Saved", resourceCulture);
            }
        }
        
        public static string SaveDBInterval {
            get {
                return ResourceManager.GetString("SaveDBInterval", resourceCulture);
            }
        }
        
        public static string SaveWorkOrderError {
            get {
                return ResourceManager.GetString("SaveWorkOrderError", resourceCulture);
            }
        }
        
        public static string Saving {
            get {
                return ResourceManager.GetString("Saving", resourceCulture);
            }
        }
        
        public static string ScanOptions {
            get {
                return ResourceManager.GetString("ScanOptions", resourceCulture);
            }
        }
        
        public static string ScanSubfolders {
            get {
                return ResourceManager.GetString("ScanSubfolders", resourceCulture);
            }
        }
        
        public static string Scenario {
            get {
                return ResourceManager.GetString("Scenario", resourceCulture);
            }
        }
        
        public static string SchedulerSvcDescription {
            get {
                return ResourceManager.GetString("SchedulerSvcDescription", resourceCulture);
            }
        }
        
        public static string SchedulerSvcDisplayName {
            get {
                return ResourceManager.GetString("SchedulerSvcDisplayName", resourceCulture);
            }
        }
        
        public static string SchedulerSvcTip {
            get {
                return ResourceManager.GetString("SchedulerSvcTip", resourceCulture);
            }
        }
        
        public static string Script {
            get {
                return ResourceManager.GetString("Script", resourceCulture);
            }
        }
        
        public static string ScriptSaved {
            get {
                return ResourceManager.GetString("ScriptSaved", resourceCulture);
            }
        }
        
        public static string Search {
            get {
                return ResourceManager.GetString("Search", resourceCulture);
            }
        }
        
        public static string SearchAbonents {
            get {
                return ResourceManager.GetString("SearchAbonents", resourceCulture);
            }
        }
        
        public static string SearchAbonentsNotFoundA {
            get {
                return ResourceManager.GetString("SearchAbonentsNotFoundA", resourceCulture);
            }
        }
        
        public static string SearchAbonentsNotFoundB {
            get {
                return ResourceManager.GetString("SearchAbonentsNotFoundB", resourceCulture);
            }
        }
        
        public static string SearchAbonentsRateNotSpecefiedPart1 {
            get {
                return ResourceManager.GetString("SearchAbonentsRateNotSpecefiedPart1", resourceCulture);
            }
        }
        
        public static string SearchAbonentsRateNotSpecefiedPart2 {
            get {
                return ResourceManager.GetString("SearchAbonentsRateNotSpecefiedPart2", resourceCulture);
            }
        }
        
        public static string SearchField {
            get {
                return ResourceManager.GetString("SearchField", resourceCulture);
            }
        }
        
        public static string SearchProvider {
            get {
                return ResourceManager.GetString("SearchProvider", resourceCulture);
            }
        }
        
        public static string SearchProviderMainProviderFound {
            get {
                return ResourceManager.GetString("SearchProviderMainProviderFound", resourceCulture);
            }
        }
        
        public static string SearchProviderMainProviderNotFound {
            get {
                return ResourceManager.GetString("SearchProviderMainProviderNotFound", resourceCulture);
            }
        }
        
        public static string SearchProviderMainSecondaryFound {
            get {
                return ResourceManager.GetString("SearchProviderMainSecondaryFound", resourceCulture);
            }
        }
        
        public static string SearchProviderMainSecondaryNotFound {
            get {
                return ResourceManager.GetString("SearchProviderMainSecondaryNotFound", resourceCulture);
            }
        }
        
        public static string Sec {
            get {
                return ResourceManager.GetString("Sec", resourceCulture);
            }
        }
        
        public static string Second2 {
            get {
                return ResourceManager.GetString("Second2", resourceCulture);
            }
        }
        
        public static string SecondaryAddress {
            get {
                return ResourceManager.GetString("SecondaryAddress", resourceCulture);
            }
        }
        
        public static string SecondaryCallTariffication {
            get {
                return ResourceManager.GetString("SecondaryCallTariffication", resourceCulture);
            }
        }
        
        public static string SecondaryCallTarifficationDisabled {
            get {
                return ResourceManager.GetString("SecondaryCallTarifficationDisabled", resourceCulture);
            }
        }
        
        public static string SecondaryCallTarifficationNewCost {
            get {
                return ResourceManager.GetString("SecondaryCallTarifficationNewCost", resourceCulture);
            }
        }
        
        public static string SecondaryProvider {
            get {
                return ResourceManager.GetString("SecondaryProvider", resourceCulture);
            }
        }
        
        public static string SecondName {
            get {
                return ResourceManager.GetString("SecondName", resourceCulture);
            }
        }
        
        public static string Seconds {
            get {
                return ResourceManager.GetString("Seconds", resourceCulture);
            }
        }
        
        public static string Seconds2 {
            get {
                return ResourceManager.GetString("Seconds2", resourceCulture);
            }
        }
        
        public static string SecondsInterval {
            get {
                return ResourceManager.GetString("SecondsInterval", resourceCulture);
            }
        }
        
        public static string SecondsIntervalPlaceholder {
            get {
                return ResourceManager.GetString("SecondsIntervalPlaceholder", resourceCulture);
            }
        }
        
        public static string SeeBacause {
            get {
                return ResourceManager.GetString("SeeBacause", resourceCulture);
            }
        }
        
        public static string SelectAll {
            get {
                return ResourceManager.GetString("SelectAll", resourceCulture);
            }
        }
        
        public static string SelectAppropriateFields {
            get {
                return ResourceManager.GetString("SelectAppropriateFields", resourceCulture);
            }
        }
        
        public static string SelectCategory {
            get {
                return ResourceManager.GetString("SelectCategory", resourceCulture);
            }
        }
        
        public static string SelectDepartment {
            get {
                return ResourceManager.GetString("SelectDepartment", resourceCulture);
            }
        }
        
        public static string Selected {
            get {
                return ResourceManager.GetString("Selected", resourceCulture);
            }
        }
        
        public static string SelectedDay {
            get {
                return ResourceManager.GetString("SelectedDay", resourceCulture);
            }
        }
        
        public static string SelectedView {
            get {
                return ResourceManager.GetString("SelectedView", resourceCulture);
            }
        }
        
        public static string SelectedViewForDuplicates {
            get {
                return ResourceManager.GetString("SelectedViewForDuplicates", resourceCulture);
            }
        }
        
        public static string SelectFileWithAccounts {
            get {
                return ResourceManager.GetString("SelectFileWithAccounts", resourceCulture);
            }
        }
        
        public static string SelectFileWithPayments {
            get {
                return ResourceManager.GetString("SelectFileWithPayments", resourceCulture);
            }
        }
        
        public static string SelectFilter {
            get {
                return ResourceManager.GetString("SelectFilter", resourceCulture);
            }
        }
        
        public static string SelectGroup {
            get {
                return ResourceManager.GetString("SelectGroup", resourceCulture);
            }
        }
        
        public static string SelectionMessage {
            get {
                return ResourceManager.GetString("SelectionMessage", resourceCulture);
            }
        }
        
        public static string SelectProvider {
            get {
                return ResourceManager.GetString("SelectProvider", resourceCulture);
            }
        }
        
        public static string SelectSecondaryProvider {
            get {
                return ResourceManager.GetString("SelectSecondaryProvider", resourceCulture);
            }
        }
        
        public static string SelectSize {
            get {
                return ResourceManager.GetString("SelectSize", resourceCulture);
            }
        }
        
        public static string SelectSubscriber {
            get {
                return ResourceManager.GetString("SelectSubscriber", resourceCulture);
            }
        }
        
        public static string SelectType {
            get {
                return ResourceManager.GetString("SelectType", resourceCulture);
            }
        }
        
        public static string SelectUnusedEquipment {
            get {
                return ResourceManager.GetString("SelectUnusedEquipment", resourceCulture);
            }
        }
    }
}
