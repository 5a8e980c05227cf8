namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {

        public static string CustomerServicesEditTitle {
            get {
                return ResourceManager.GetString("CustomerServicesEditTitle", resourceCulture);
            }
        }
        
        public static string CustomerServicesFixedCost {
            get {
                return ResourceManager.GetString("CustomerServicesFixedCost", resourceCulture);
            }
        }

        public static string CustomerServicesFixPrice {
            get {
                return ResourceManager.GetString("CustomerServicesFixPrice", resourceCulture);
            }
        }

        public static string CustomerServicesFromDate {
            get {
                return ResourceManager.GetString("CustomerServicesFromDate", resourceCulture);
            }
        }

        public static string CustomerServicesList {
            get {
                return ResourceManager.GetString("CustomerServicesList", resourceCulture);
            }
        }

        public static string CustomerServicesMultipleDNs {
            get {
                return ResourceManager.GetString("CustomerServicesMultipleDNs", resourceCulture);
            }
        }

        public static string CustomerServicesNamePlaceholder {
            get {
                return ResourceManager.GetString("CustomerServicesNamePlaceholder", resourceCulture);
            }
        }

        public static string CustomerServicesNegativeBalance {
            get {
                return ResourceManager.GetString("CustomerServicesNegativeBalance", resourceCulture);
            }
        }

        public static string CustomerServicesNewTitle {
            get {
                return ResourceManager.GetString("CustomerServicesNewTitle", resourceCulture);
            }
        }
        
        public static string CustomerServicesOther {
            get {
                return ResourceManager.GetString("CustomerServicesOther", resourceCulture);
            }
        }
        
        public static string CustomerServicesPostpaid {
            get {
                return ResourceManager.GetString("CustomerServicesPostpaid", resourceCulture);
            }
        }
        
        public static string CustomerServicesRate {
            get {
                return ResourceManager.GetString("CustomerServicesRate", resourceCulture);
            }
        }

        public static string CustomerServicesRenamingMsg {
            get {
                return ResourceManager.GetString("CustomerServicesRenamingMsg", resourceCulture);
            }
        }

        public static string CustomerServicesRequireDN {
            get {
                return ResourceManager.GetString("CustomerServicesRequireDN", resourceCulture);
            }
        }

        public static string CustomerServicesRespectDamages {
            get {
                return ResourceManager.GetString("CustomerServicesRespectDamages", resourceCulture);
            }
        }
        
        public static string CustomerServicesTableActive {
            get {
                return ResourceManager.GetString("CustomerServicesTableActive", resourceCulture);
            }
        }

        public static string CustomerServicesTableCode {
            get {
                return ResourceManager.GetString("CustomerServicesTableCode", resourceCulture);
            }
        }
        
        public static string CustomerServicesTableCodePlaceholder {
            get {
                return ResourceManager.GetString("CustomerServicesTableCodePlaceholder", resourceCulture);
            }
        }
        
        public static string CustomerServicesTableCurr {
            get {
                return ResourceManager.GetString("CustomerServicesTableCurr", resourceCulture);
            }
        }

        public static string CustomerServicesTableDescription {
            get {
                return ResourceManager.GetString("CustomerServicesTableDescription", resourceCulture);
            }
        }
        
        public static string CustomerServicesTableDescriptionPlaseholder {
            get {
                return ResourceManager.GetString("CustomerServicesTableDescriptionPlaseholder", resourceCulture);
            }
        }

        public static string CustomerServicesTableEvery {
            get {
                return ResourceManager.GetString("CustomerServicesTableEvery", resourceCulture);
            }
        }

        public static string CustomerServicesTableFee {
            get {
                return ResourceManager.GetString("CustomerServicesTableFee", resourceCulture);
            }
        }
        
        public static string CustomerServicesTableID {
            get {
                return ResourceManager.GetString("CustomerServicesTableID", resourceCulture);
            }
        }
        
        public static string CustomerServicesTableName {
            get {
                return ResourceManager.GetString("CustomerServicesTableName", resourceCulture);
            }
        }

        public static string CustomerServicesTablePeriod {
            get {
                return ResourceManager.GetString("CustomerServicesTablePeriod", resourceCulture);
            }
        }

        public static string CustomerServicesTableTarif {
            get {
                return ResourceManager.GetString("CustomerServicesTableTarif", resourceCulture);
            }
        }

        public static string CustomPeriod {
            get {
                return ResourceManager.GetString("CustomPeriod", resourceCulture);
            }
        }
        
        public static string CustomСategories {
            get {
                return ResourceManager.GetString("CustomСategories", resourceCulture);
            }
        }

        public static string Damage {
            get {
                return ResourceManager.GetString("Damage", resourceCulture);
            }
        }
        
        public static string DamagedDay {
            get {
                return ResourceManager.GetString("DamagedDay", resourceCulture);
            }
        }

        public static string DamagedDayDelete {
            get {
                return ResourceManager.GetString("DamagedDayDelete", resourceCulture);
            }
        }

        public static string DamagedDayDeleteAll {
            get {
                return ResourceManager.GetString("DamagedDayDeleteAll", resourceCulture);
            }
        }

        public static string DamagedDays {
            get {
                return ResourceManager.GetString("DamagedDays", resourceCulture);
            }
        }

        public static string Damages {
            get {
                return ResourceManager.GetString("Damages", resourceCulture);
            }
        }

        public static string Dashboard {
            get {
                return ResourceManager.GetString("Dashboard", resourceCulture);
            }
        }

        public static string DashboardRightDesc {
            get {
                return ResourceManager.GetString("DashboardRightDesc", resourceCulture);
            }
        }

        public static string DashboardRightFullDesc {
            get {
                return ResourceManager.GetString("DashboardRightFullDesc", resourceCulture);
            }
        }

        public static string DashboardRightTitle {
            get {
                return ResourceManager.GetString("DashboardRightTitle", resourceCulture);
            }
        }

        public static string Data {
            get {
                return ResourceManager.GetString("Data", resourceCulture);
            }
        }

        public static string Database {
            get {
                return ResourceManager.GetString("Database", resourceCulture);
            }
        }

        public static string DatabaseFreeSpaceNoLimit {
            get {
                return ResourceManager.GetString("DatabaseFreeSpaceNoLimit", resourceCulture);
            }
        }

        public static string DatabaseInformationDBSize {
            get {
                return ResourceManager.GetString("DatabaseInformationDBSize", resourceCulture);
            }
        }

        public static string DatabaseInformationLogSize {
            get {
                return ResourceManager.GetString("DatabaseInformationLogSize", resourceCulture);
            }
        }

        public static string DatabaseInformationServerName {
            get {
                return ResourceManager.GetString("DatabaseInformationServerName", resourceCulture);
            }
        }

        public static string DatabaseInformationServerOnline {
            get {
                return ResourceManager.GetString("DatabaseInformationServerOnline", resourceCulture);
            }
        }

        public static string DatabaseInformationServerOnlinedays {
            get {
                return ResourceManager.GetString("DatabaseInformationServerOnlinedays", resourceCulture);
            }
        }

        public static string DatabaseInformationSQLName {
            get {
                return ResourceManager.GetString("DatabaseInformationSQLName", resourceCulture);
            }
        }

        public static string DatabaseInformationVersion {
            get {
                return ResourceManager.GetString("DatabaseInformationVersion", resourceCulture);
            }
        }

        public static string DatabaseName {
            get {
                return ResourceManager.GetString("DatabaseName", resourceCulture);
            }
        }

        public static string DatabaseNamePlaceholder {
            get {
                return ResourceManager.GetString("DatabaseNamePlaceholder", resourceCulture);
            }
        }

        public static string DatabaseUnavailable {
            get {
                return ResourceManager.GetString("DatabaseUnavailable", resourceCulture);
            }
        }

        public static string DataCollAndPrimProcTitle {
            get {
                return ResourceManager.GetString("DataCollAndPrimProcTitle", resourceCulture);
            }
        }

        public static string DataLoading {
            get {
                return ResourceManager.GetString("DataLoading", resourceCulture);
            }
        }

        public static string DataLoadingDesc1Part1 {
            get {
                return ResourceManager.GetString("DataLoadingDesc1Part1", resourceCulture);
            }
        }

        public static string DataLoadingDesc1Part2 {
            get {
                return ResourceManager.GetString("DataLoadingDesc1Part2", resourceCulture);
            }
        }
        
        public static string DataLoadingDesc1Part3 {
            get {
                return ResourceManager.GetString("DataLoadingDesc1Part3", resourceCulture);
            }
        }

        public static string DataLoadingDesc2Part1 {
            get {
                return ResourceManager.GetString("DataLoadingDesc2Part1", resourceCulture);
            }
        }
        
        public static string DataLoadingDesc2Part2 {
            get {
                return ResourceManager.GetString("DataLoadingDesc2Part2", resourceCulture);
            }
        }

        public static string DataLoadingDesc3 {
            get {
                return ResourceManager.GetString("DataLoadingDesc3", resourceCulture);
            }
        }
        
        public static string DataServerError {
            get {
                return ResourceManager.GetString("DataServerError", resourceCulture);
            }
        }
        
        public static string DataSource {
            get {
                return ResourceManager.GetString("DataSource", resourceCulture);
            }
        }

        public static string DatasourceBtnTile {
            get {
                return ResourceManager.GetString("DatasourceBtnTile", resourceCulture);
            }
        }

        public static string DataSourceConnected {
            get {
                return ResourceManager.GetString("DataSourceConnected", resourceCulture);
            }
        }

        public static string DataSourceDisconnected {
            get {
                return ResourceManager.GetString("DataSourceDisconnected", resourceCulture);
            }
        }

        public static string DatasourceNotYet {
            get {
                return ResourceManager.GetString("DatasourceNotYet", resourceCulture);
            }
        }

        public static string DatasourceSavedMsg {
            get {
                return ResourceManager.GetString("DatasourceSavedMsg", resourceCulture);
            }
        }
        
        public static string DataType {
            get {
                return ResourceManager.GetString("DataType", resourceCulture);
            }
        }
        
        public static string DataView {
            get {
                return ResourceManager.GetString("DataView", resourceCulture);
            }
        }
        
        public static string Date {
            get {
                return ResourceManager.GetString("Date", resourceCulture);
            }
        }

        public static string DateFieldName {
            get {
                return ResourceManager.GetString("DateFieldName", resourceCulture);
            }
        }

        public static string DateFieldNamePlaceholder {
            get {
                return ResourceManager.GetString("DateFieldNamePlaceholder", resourceCulture);
            }
        }

        public static string DateFieldType {
            get {
                return ResourceManager.GetString("DateFieldType", resourceCulture);
            }
        }

        public static string Dateformat {
            get {
                return ResourceManager.GetString("Dateformat", resourceCulture);
            }
        }
        
        public static string Dateformat1 {
            get {
                return ResourceManager.GetString("Dateformat1", resourceCulture);
            }
        }
        
        public static string Dateformat2 {
            get {
                return ResourceManager.GetString("Dateformat2", resourceCulture);
            }
        }
        
        public static string Dateformat3 {
            get {
                return ResourceManager.GetString("Dateformat3", resourceCulture);
            }
        }

        public static string Dateformat4 {
            get {
                return ResourceManager.GetString("Dateformat4", resourceCulture);
            }
        }

        public static string DateformatPlaceholder {
            get {
                return ResourceManager.GetString("DateformatPlaceholder", resourceCulture);
            }
        }

        public static string DatePlaceholder {
            get {
                return ResourceManager.GetString("DatePlaceholder", resourceCulture);
            }
        }
        
        public static string DateTime {
            get {
                return ResourceManager.GetString("DateTime", resourceCulture);
            }
        }

        public static string Day2 {
            get {
                return ResourceManager.GetString("Day2", resourceCulture);
            }
        }

        public static string DayDivision {
            get {
                return ResourceManager.GetString("DayDivision", resourceCulture);
            }
        }

        public static string DayDivision_12hours {
            get {
                return ResourceManager.GetString("DayDivision_12hours", resourceCulture);
            }
        }

        public static string DayDivision_1hour {
            get {
                return ResourceManager.GetString("DayDivision_1hour", resourceCulture);
            }
        }

        public static string DayDivision_24hours {
            get {
                return ResourceManager.GetString("DayDivision_24hours", resourceCulture);
            }
        }
        
        public static string DayDivision_2hours {
            get {
                return ResourceManager.GetString("DayDivision_2hours", resourceCulture);
            }
        }

        public static string DayDivision_30min {
            get {
                return ResourceManager.GetString("DayDivision_30min", resourceCulture);
            }
        }
        
        public static string DayDivision_6hours {
            get {
                return ResourceManager.GetString("DayDivision_6hours", resourceCulture);
            }
        }
        
        public static string Days {
            get {
                return ResourceManager.GetString("Days", resourceCulture);
            }
        }

        public static string DayTypeHoliday {
            get {
                return ResourceManager.GetString("DayTypeHoliday", resourceCulture);
            }
        }

        public static string DayTypes {
            get {
                return ResourceManager.GetString("DayTypes", resourceCulture);
            }
        }

        public static string DayTypeSaturday {
            get {
                return ResourceManager.GetString("DayTypeSaturday", resourceCulture);
            }
        }

        public static string DayTypesDay {
            get {
                return ResourceManager.GetString("DayTypesDay", resourceCulture);
            }
        }
        
        public static string DayTypesDayType {
            get {
                return ResourceManager.GetString("DayTypesDayType", resourceCulture);
            }
        }

        public static string DayTypesDeleteMsg {
            get {
                return ResourceManager.GetString("DayTypesDeleteMsg", resourceCulture);
            }
        }
        
        public static string DayTypesEveryYear {
            get {
                return ResourceManager.GetString("DayTypesEveryYear", resourceCulture);
            }
        }

        public static string DayTypesEveryYearNo {
            get {
                return ResourceManager.GetString("DayTypesEveryYearNo", resourceCulture);
            }
        }

        public static string DayTypesEveryYearYes {
            get {
                return ResourceManager.GetString("DayTypesEveryYearYes", resourceCulture);
            }
        }

        public static string DayTypesNew {
            get {
                return ResourceManager.GetString("DayTypesNew", resourceCulture);
            }
        }

        public static string DayTypeSunday {
            get {
                return ResourceManager.GetString("DayTypeSunday", resourceCulture);
            }
        }

        public static string DayTypeUnknown {
            get {
                return ResourceManager.GetString("DayTypeUnknown", resourceCulture);
            }
        }

        public static string DayTypeWorkday {
            get {
                return ResourceManager.GetString("DayTypeWorkday", resourceCulture);
            }
        }

        public static string DBackupBtnChangeDesc {
            get {
                return ResourceManager.GetString("DBackupBtnChangeDesc", resourceCulture);
            }
        }
        
        public static string DBackupBtnClean {
            get {
                return ResourceManager.GetString("DBackupBtnClean", resourceCulture);
            }
        }

        public static string DBackupBtnCreateDiff {
            get {
                return ResourceManager.GetString("DBackupBtnCreateDiff", resourceCulture);
            }
        }

        public static string DBackupBtnCreateFull {
            get {
                return ResourceManager.GetString("DBackupBtnCreateFull", resourceCulture);
            }
        }

        public static string DBackupBtnRefresh {
            get {
                return ResourceManager.GetString("DBackupBtnRefresh", resourceCulture);
            }
        }

        public static string DBackupCleanMsg {
            get {
                return ResourceManager.GetString("DBackupCleanMsg", resourceCulture);
            }
        }
        
        public static string DBackupCleanTableText {
            get {
                return ResourceManager.GetString("DBackupCleanTableText", resourceCulture);
            }
        }
        
        public static string DBackupCleanTitle {
            get {
                return ResourceManager.GetString("DBackupCleanTitle", resourceCulture);
            }
        }
        
        public static string DBackupCreatedFull {
            get {
                return ResourceManager.GetString("DBackupCreatedFull", resourceCulture);
            }
        }

        public static string DBackupCreateTitle {
            get {
                return ResourceManager.GetString("DBackupCreateTitle", resourceCulture);
            }
        }

        public static string DBackupEditDescTitle {
            get {
                return ResourceManager.GetString("DBackupEditDescTitle", resourceCulture);
            }
        }

        public static string DBackupEmptyDescMsg {
            get {
                return ResourceManager.GetString("DBackupEmptyDescMsg", resourceCulture);
            }
        }

        public static string DBackupEmptyPathMsg {
            get {
                return ResourceManager.GetString("DBackupEmptyPathMsg", resourceCulture);
            }
        }
        
        public static string DBackupFail {
            get {
                return ResourceManager.GetString("DBackupFail", resourceCulture);
            }
        }
        
        public static string DBackupFailMsg {
            get {
                return ResourceManager.GetString("DBackupFailMsg", resourceCulture);
            }
        }

        public static string DBackupLastBackupHight2AlertPart1 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHight2AlertPart1", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupHight2AlertPart2 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHight2AlertPart2", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupHightAlertPart1 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHightAlertPart1", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupHightAlertPart2 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHightAlertPart2", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupHightAlertPart3 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHightAlertPart3", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupHightAlertPart4 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHightAlertPart4", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupHightAlertPart5 {
            get {
                return ResourceManager.GetString("DBackupLastBackupHightAlertPart5", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupLowAlertPart1 {
            get {
                return ResourceManager.GetString("DBackupLastBackupLowAlertPart1", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupLowAlertPart2 {
            get {
                return ResourceManager.GetString("DBackupLastBackupLowAlertPart2", resourceCulture);
            }
        }
        
        public static string DBackupLastBackupTitle {
            get {
                return ResourceManager.GetString("DBackupLastBackupTitle", resourceCulture);
            }
        }

        public static string DBackupListTitle {
            get {
                return ResourceManager.GetString("DBackupListTitle", resourceCulture);
            }
        }

        public static string DBackupPathNotFoundPart1 {
            get {
                return ResourceManager.GetString("DBackupPathNotFoundPart1", resourceCulture);
            }
        }
        
        public static string DBackupPathNotFoundPart2 {
            get {
                return ResourceManager.GetString("DBackupPathNotFoundPart2", resourceCulture);
            }
        }

        public static string DBackupSavedMsgPart0 {
            get {
                return ResourceManager.GetString("DBackupSavedMsgPart0", resourceCulture);
            }
        }

        public static string DBackupSavedMsgPart1 {
            get {
                return ResourceManager.GetString("DBackupSavedMsgPart1", resourceCulture);
            }
        }

        public static string DBackupSavedMsgPart11 {
            get {
                return ResourceManager.GetString("DBackupSavedMsgPart11", resourceCulture);
            }
        }
        
        public static string DBackupSavedMsgPart2 {
            get {
                return ResourceManager.GetString("DBackupSavedMsgPart2", resourceCulture);
            }
        }
        
        public static string DBackupSavedMsgPart21 {
            get {
                return ResourceManager.GetString("DBackupSavedMsgPart21", resourceCulture);
            }
        }
        
        public static string DBackupSavedMsgPart3 {
            get {
                return ResourceManager.GetString("DBackupSavedMsgPart3", resourceCulture);
            }
        }

        public static string DBackupSaveLocation {
            get {
                return ResourceManager.GetString("DBackupSaveLocation", resourceCulture);
            }
        }

        public static string DBackupSaveLocationPlaceholder {
            get {
                return ResourceManager.GetString("DBackupSaveLocationPlaceholder", resourceCulture);
            }
        }

        public static string DBackupSaveLocationTitle {
            get {
                return ResourceManager.GetString("DBackupSaveLocationTitle", resourceCulture);
            }
        }
        
        public static string DBackupSpinerPart1 {
            get {
                return ResourceManager.GetString("DBackupSpinerPart1", resourceCulture);
            }
        }
        
        public static string DBackupSpinerPart2 {
            get {
                return ResourceManager.GetString("DBackupSpinerPart2", resourceCulture);
            }
        }
        
        public static string DBackupSpinerPart3 {
            get {
                return ResourceManager.GetString("DBackupSpinerPart3", resourceCulture);
            }
        }
        
        public static string DBackupSuccess {
            get {
                return ResourceManager.GetString("DBackupSuccess", resourceCulture);
            }
        }
        
        public static string DBackupSuccessPart1 {
            get {
                return ResourceManager.GetString("DBackupSuccessPart1", resourceCulture);
            }
        }
        
        public static string DBackupSuccessPart2 {
            get {
                return ResourceManager.GetString("DBackupSuccessPart2", resourceCulture);
            }
        }

        public static string DBackupTableFileName {
            get {
                return ResourceManager.GetString("DBackupTableFileName", resourceCulture);
            }
        }

        public static string DBackupTableRecDate {
            get {
                return ResourceManager.GetString("DBackupTableRecDate", resourceCulture);
            }
        }

        public static string DBackupTableResult {
            get {
                return ResourceManager.GetString("DBackupTableResult", resourceCulture);
            }
        }

        public static string DBackupTableType {
            get {
                return ResourceManager.GetString("DBackupTableType", resourceCulture);
            }
        }

        public static string DBackupTitle {
            get {
                return ResourceManager.GetString("DBackupTitle", resourceCulture);
            }
        }

        public static string DBackupType0 {
            get {
                return ResourceManager.GetString("DBackupType0", resourceCulture);
            }
        }
        
        public static string DBackupType1 {
            get {
                return ResourceManager.GetString("DBackupType1", resourceCulture);
            }
        }
        
        public static string DBackupType3 {
            get {
                return ResourceManager.GetString("DBackupType3", resourceCulture);
            }
        }
        
        public static string DBAdminRights {
            get {
                return ResourceManager.GetString("DBAdminRights", resourceCulture);
            }
        }

        public static string DBCallsArchive {
            get {
                return ResourceManager.GetString("DBCallsArchive", resourceCulture);
            }
        }

        public static string DBCallsArchiveCreated {
            get {
                return ResourceManager.GetString("DBCallsArchiveCreated", resourceCulture);
            }
        }
        
        public static string DBCallsArchiveMake {
            get {
                return ResourceManager.GetString("DBCallsArchiveMake", resourceCulture);
            }
        }

        public static string DBCallsDatePeriod {
            get {
                return ResourceManager.GetString("DBCallsDatePeriod", resourceCulture);
            }
        }

        public static string DBCallsDatePeriodAllTime {
            get {
                return ResourceManager.GetString("DBCallsDatePeriodAllTime", resourceCulture);
            }
        }

        public static string DBCallsDatePeriodCustom {
            get {
                return ResourceManager.GetString("DBCallsDatePeriodCustom", resourceCulture);
            }
        }

        public static string DBCallsDatePeriodLastMonth {
            get {
                return ResourceManager.GetString("DBCallsDatePeriodLastMonth", resourceCulture);
            }
        }

        public static string DBCallsDelete {
            get {
                return ResourceManager.GetString("DBCallsDelete", resourceCulture);
            }
        }

        public static string DBCallsDeleteCalls {
            get {
                return ResourceManager.GetString("DBCallsDeleteCalls", resourceCulture);
            }
        }

        public static string DBCallsDeleteMake {
            get {
                return ResourceManager.GetString("DBCallsDeleteMake", resourceCulture);
            }
        }

        public static string DBCallsDontRestoreID {
            get {
                return ResourceManager.GetString("DBCallsDontRestoreID", resourceCulture);
            }
        }

        public static string DBCallsDonwload {
            get {
                return ResourceManager.GetString("DBCallsDonwload", resourceCulture);
            }
        }

        public static string DBCallsEndDate {
            get {
                return ResourceManager.GetString("DBCallsEndDate", resourceCulture);
            }
        }
        
        public static string DBCallsNoDeviceError {
            get {
                return ResourceManager.GetString("DBCallsNoDeviceError", resourceCulture);
            }
        }
        
        public static string DBCallsNoFileError {
            get {
                return ResourceManager.GetString("DBCallsNoFileError", resourceCulture);
            }
        }
        
        public static string DBCallsNoFileNoDeviceError {
            get {
                return ResourceManager.GetString("DBCallsNoFileNoDeviceError", resourceCulture);
            }
        }
        
        public static string DBCallsOvverideDevice {
            get {
                return ResourceManager.GetString("DBCallsOvverideDevice", resourceCulture);
            }
        }
        
        public static string DBCallsRechargeMake {
            get {
                return ResourceManager.GetString("DBCallsRechargeMake", resourceCulture);
            }
        }
        
        public static string DBCallsRestore {
            get {
                return ResourceManager.GetString("DBCallsRestore", resourceCulture);
            }
        }
        
        public static string DBCallsRestoreMake {
            get {
                return ResourceManager.GetString("DBCallsRestoreMake", resourceCulture);
            }
        }

        public static string DBCallsResult {
            get {
                return ResourceManager.GetString("DBCallsResult", resourceCulture);
            }
        }

        public static string DBCallsStartDate {
            get {
                return ResourceManager.GetString("DBCallsStartDate", resourceCulture);
            }
        }

        public static string DBConnTableApp {
            get {
                return ResourceManager.GetString("DBConnTableApp", resourceCulture);
            }
        }
        
        public static string DBConnTableCmd {
            get {
                return ResourceManager.GetString("DBConnTableCmd", resourceCulture);
            }
        }

        public static string DBConnTableCPU {
            get {
                return ResourceManager.GetString("DBConnTableCPU", resourceCulture);
            }
        }

        public static string DBConnTableDatabase {
            get {
                return ResourceManager.GetString("DBConnTableDatabase", resourceCulture);
            }
        }

        public static string DBConnTableHost {
            get {
                return ResourceManager.GetString("DBConnTableHost", resourceCulture);
            }
        }

        public static string DBConnTableIO {
            get {
                return ResourceManager.GetString("DBConnTableIO", resourceCulture);
            }
        }

        public static string DBConnTableLastB {
            get {
                return ResourceManager.GetString("DBConnTableLastB", resourceCulture);
            }
        }

        public static string DBConnTableLib {
            get {
                return ResourceManager.GetString("DBConnTableLib", resourceCulture);
            }
        }

        public static string DBConnTableLogin {
            get {
                return ResourceManager.GetString("DBConnTableLogin", resourceCulture);
            }
        }
        
        public static string DBConnTableMAC {
            get {
                return ResourceManager.GetString("DBConnTableMAC", resourceCulture);
            }
        }
        
        public static string DBConnTableMuse {
            get {
                return ResourceManager.GetString("DBConnTableMuse", resourceCulture);
            }
        }

        public static string DBConnTablePID {
            get {
                return ResourceManager.GetString("DBConnTablePID", resourceCulture);
            }
        }

        public static string DBConnTableStatus {
            get {
                return ResourceManager.GetString("DBConnTableStatus", resourceCulture);
            }
        }
        
        public static string DBConnTableTrans {
            get {
                return ResourceManager.GetString("DBConnTableTrans", resourceCulture);
            }
        }

        public static string DBConnTableUser {
            get {
                return ResourceManager.GetString("DBConnTableUser", resourceCulture);
            }
        }

        public static string DBConnTableWait {
            get {
                return ResourceManager.GetString("DBConnTableWait", resourceCulture);
            }
        }

        public static string DBFilesLoactionBackupFolder {
            get {
                return ResourceManager.GetString("DBFilesLoactionBackupFolder", resourceCulture);
            }
        }

        public static string DBFilesLoactionCustom {
            get {
                return ResourceManager.GetString("DBFilesLoactionCustom", resourceCulture);
            }
        }
        
        public static string DBFilesLoactionDefault {
            get {
                return ResourceManager.GetString("DBFilesLoactionDefault", resourceCulture);
            }
        }
        
        public static string DBInfoShowConn {
            get {
                return ResourceManager.GetString("DBInfoShowConn", resourceCulture);
            }
        }
        
        public static string DBInfoShowInfo {
            get {
                return ResourceManager.GetString("DBInfoShowInfo", resourceCulture);
            }
        }
        
        public static string DBInfoShowMoveTitle {
            get {
                return ResourceManager.GetString("DBInfoShowMoveTitle", resourceCulture);
            }
        }
        
        public static string DBInfoShowRestoreTitle {
            get {
                return ResourceManager.GetString("DBInfoShowRestoreTitle", resourceCulture);
            }
        }
        
        public static string DBInfoTableFile {
            get {
                return ResourceManager.GetString("DBInfoTableFile", resourceCulture);
            }
        }
        
        public static string DBInfoTableKey {
            get {
                return ResourceManager.GetString("DBInfoTableKey", resourceCulture);
            }
        }

        public static string DBInfoTableSize {
            get {
                return ResourceManager.GetString("DBInfoTableSize", resourceCulture);
            }
        }
        
        public static string DBInfoTableSQLBDID {
            get {
                return ResourceManager.GetString("DBInfoTableSQLBDID", resourceCulture);
            }
        }

        public static string DBInfoTableSQLCompat {
            get {
                return ResourceManager.GetString("DBInfoTableSQLCompat", resourceCulture);
            }
        }

        public static string DBInfoTableSQLCreated {
            get {
                return ResourceManager.GetString("DBInfoTableSQLCreated", resourceCulture);
            }
        }

        public static string DBInfoTableSQLName {
            get {
                return ResourceManager.GetString("DBInfoTableSQLName", resourceCulture);
            }
        }

        public static string DBInfoTableSQLOwner {
            get {
                return ResourceManager.GetString("DBInfoTableSQLOwner", resourceCulture);
            }
        }

        public static string DBInfoTableSQLPath {
            get {
                return ResourceManager.GetString("DBInfoTableSQLPath", resourceCulture);
            }
        }

        public static string DBInfoTableSQLServer {
            get {
                return ResourceManager.GetString("DBInfoTableSQLServer", resourceCulture);
            }
        }

        public static string DBInfoTableSQLSize {
            get {
                return ResourceManager.GetString("DBInfoTableSQLSize", resourceCulture);
            }
        }

        public static string DBInfoTableSQLStatus {
            get {
                return ResourceManager.GetString("DBInfoTableSQLStatus", resourceCulture);
            }
        }

        public static string DBInfoTableValue {
            get {
                return ResourceManager.GetString("DBInfoTableValue", resourceCulture);
            }
        }

        public static string DBInfoTitle {
            get {
                return ResourceManager.GetString("DBInfoTitle", resourceCulture);
            }
        }

        public static string DBRatingTitle {
            get {
                return ResourceManager.GetString("DBRatingTitle", resourceCulture);
            }
        }

        public static string DBVersionTitle {
            get {
                return ResourceManager.GetString("DBVersionTitle", resourceCulture);
            }
        }
        
        public static string Deadline {
            get {
                return ResourceManager.GetString("Deadline", resourceCulture);
            }
        }

        public static string Debit {
            get {
                return ResourceManager.GetString("Debit", resourceCulture);
            }
        }

        public static string DebitClearingMsg {
            get {
                return ResourceManager.GetString("DebitClearingMsg", resourceCulture);
            }
        }
        
        public static string DefaultAdminEmail {
            get {
                return ResourceManager.GetString("DefaultAdminEmail", resourceCulture);
            }
        }

        public static string DefaultAdminTitle {
            get {
                return ResourceManager.GetString("DefaultAdminTitle", resourceCulture);
            }
        }
        
        public static string DefaultPbxName {
            get {
                return ResourceManager.GetString("DefaultPbxName", resourceCulture);
            }
        }
        
        public static string DefaultRange {
            get {
                return ResourceManager.GetString("DefaultRange", resourceCulture);
            }
        }
        
        public static string Definition {
            get {
                return ResourceManager.GetString("Definition", resourceCulture);
            }
        }

        public static string DelepePaymentMsg {
            get {
                return ResourceManager.GetString("DelepePaymentMsg", resourceCulture);
            }
        }
    }
}
