namespace QuataRo.Tariscope.WebAdministration.Resources {
    using System;
    
    
    public partial class Resource {
        
        public static string TrafficCalculationSelectedViews {
            get {
                return ResourceManager.GetString("TrafficCalculationSelectedViews", resourceCulture);
            }
        }
        
        public static string TrafficCalculationSelectViews {
            get {
                return ResourceManager.GetString("TrafficCalculationSelectViews", resourceCulture);
            }
        }
        
        public static string TrafficCalculationSetPeriod {
            get {
                return ResourceManager.GetString("TrafficCalculationSetPeriod", resourceCulture);
            }
        }
        
        public static string TrafficCalculationTime {
            get {
                return ResourceManager.GetString("TrafficCalculationTime", resourceCulture);
            }
        }
        
        public static string TrafficCalculationTo {
            get {
                return ResourceManager.GetString("TrafficCalculationTo", resourceCulture);
            }
        }
        
        public static string TrafficCalculationTotalCalls {
            get {
                return ResourceManager.GetString("TrafficCalculationTotalCalls", resourceCulture);
            }
        }
        
        public static string TrafficCalculationViewNotSelected {
            get {
                return ResourceManager.GetString("TrafficCalculationViewNotSelected", resourceCulture);
            }
        }
        
        public static string TrafficCalculationViews {
            get {
                return ResourceManager.GetString("TrafficCalculationViews", resourceCulture);
            }
        }
        
        public static string TrafficCalculationYorLink {
            get {
                return ResourceManager.GetString("TrafficCalculationYorLink", resourceCulture);
            }
        }
        
        public static string TrafficOnlyNonZeroMsg {
            get {
                return ResourceManager.GetString("TrafficOnlyNonZeroMsg", resourceCulture);
            }
        }
        
        public static string TransCallsTariff {
            get {
                return ResourceManager.GetString("TransCallsTariff", resourceCulture);
            }
        }
        
        public static string TransferBalance {
            get {
                return ResourceManager.GetString("TransferBalance", resourceCulture);
            }
        }
        
        public static string TransferDevice {
            get {
                return ResourceManager.GetString("TransferDevice", resourceCulture);
            }
        }
        
        public static string TransferDeviceNotselected {
            get {
                return ResourceManager.GetString("TransferDeviceNotselected", resourceCulture);
            }
        }
        
        public static string TransferEditDevicePart1 {
            get {
                return ResourceManager.GetString("TransferEditDevicePart1", resourceCulture);
            }
        }
        
        public static string TransferEditDevicePart2 {
            get {
                return ResourceManager.GetString("TransferEditDevicePart2", resourceCulture);
            }
        }
        
        public static string TransferEditDevicePart3 {
            get {
                return ResourceManager.GetString("TransferEditDevicePart3", resourceCulture);
            }
        }
        
        public static string TransferSelectDevicePart1 {
            get {
                return ResourceManager.GetString("TransferSelectDevicePart1", resourceCulture);
            }
        }
        
        public static string TransferSelectDevicePart2 {
            get {
                return ResourceManager.GetString("TransferSelectDevicePart2", resourceCulture);
            }
        }
        
        public static string TransferSelectDevicePart3 {
            get {
                return ResourceManager.GetString("TransferSelectDevicePart3", resourceCulture);
            }
        }
        
        public static string TransitCharging {
            get {
                return ResourceManager.GetString("TransitCharging", resourceCulture);
            }
        }
        
        public static string TrasferErrorType1 {
            get {
                return ResourceManager.GetString("TrasferErrorType1", resourceCulture);
            }
        }
        
        public static string TrasferErrorType2 {
            get {
                return ResourceManager.GetString("TrasferErrorType2", resourceCulture);
            }
        }
        
        public static string TrasferErrorType3 {
            get {
                return ResourceManager.GetString("TrasferErrorType3", resourceCulture);
            }
        }
        
        public static string Trunk {
            get {
                return ResourceManager.GetString("Trunk", resourceCulture);
            }
        }
        
        public static string TryToRun {
            get {
                return ResourceManager.GetString("TryToRun", resourceCulture);
            }
        }
        
        public static string TrytoStop {
            get {
                return ResourceManager.GetString("TrytoStop", resourceCulture);
            }
        }
        
        public static string TSMAINNotWorkign {
            get {
                return ResourceManager.GetString("TSMAINNotWorkign", resourceCulture);
            }
        }
        
        public static string TSObserver {
            get {
                return ResourceManager.GetString("TSObserver", resourceCulture);
            }
        }
        
        public static string TSObserverSvcDescription {
            get {
                return ResourceManager.GetString("TSObserverSvcDescription", resourceCulture);
            }
        }
        
        public static string TSObserverSvcNamePrefix {
            get {
                return ResourceManager.GetString("TSObserverSvcNamePrefix", resourceCulture);
            }
        }
        
        public static string TSObserverSvcNamePrefixRemote {
            get {
                return ResourceManager.GetString("TSObserverSvcNamePrefixRemote", resourceCulture);
            }
        }
        
        public static string TSObserverSvcTip {
            get {
                return ResourceManager.GetString("TSObserverSvcTip", resourceCulture);
            }
        }
        
        public static string TSWebsite {
            get {
                return ResourceManager.GetString("TSWebsite", resourceCulture);
            }
        }
        
        public static string Tuesday {
            get {
                return ResourceManager.GetString("Tuesday", resourceCulture);
            }
        }
        
        public static string Type {
            get {
                return ResourceManager.GetString("Type", resourceCulture);
            }
        }
        
        public static string TypeEmpty {
            get {
                return ResourceManager.GetString("TypeEmpty", resourceCulture);
            }
        }
        
        public static string TypePlaceholder {
            get {
                return ResourceManager.GetString("TypePlaceholder", resourceCulture);
            }
        }
        
        public static string UID {
            get {
                return ResourceManager.GetString("UID", resourceCulture);
            }
        }
        
        public static string Ukraine {
            get {
                return ResourceManager.GetString("Ukraine", resourceCulture);
            }
        }
        
        public static string UnableServerConnect {
            get {
                return ResourceManager.GetString("UnableServerConnect", resourceCulture);
            }
        }
        
        public static string UnableToProcess {
            get {
                return ResourceManager.GetString("UnableToProcess", resourceCulture);
            }
        }
        
        public static string Unassigned {
            get {
                return ResourceManager.GetString("Unassigned", resourceCulture);
            }
        }
        
        public static string UnassignedNumberType {
            get {
                return ResourceManager.GetString("UnassignedNumberType", resourceCulture);
            }
        }
        
        public static string UnavailablePersonalArea {
            get {
                return ResourceManager.GetString("UnavailablePersonalArea", resourceCulture);
            }
        }
        
        public static string UnavailablePersonalAreaMessage {
            get {
                return ResourceManager.GetString("UnavailablePersonalAreaMessage", resourceCulture);
            }
        }
        
        public static string UnBlockBtn {
            get {
                return ResourceManager.GetString("UnBlockBtn", resourceCulture);
            }
        }
        
        public static string Uninstall {
            get {
                return ResourceManager.GetString("Uninstall", resourceCulture);
            }
        }
        
        public static string UnknownDirectionMsg {
            get {
                return ResourceManager.GetString("UnknownDirectionMsg", resourceCulture);
            }
        }
        
        public static string Unlimited {
            get {
                return ResourceManager.GetString("Unlimited", resourceCulture);
            }
        }
        
        public static string UnLockMonth {
            get {
                return ResourceManager.GetString("UnLockMonth", resourceCulture);
            }
        }
        
        public static string Unpack7zip {
            get {
                return ResourceManager.GetString("Unpack7zip", resourceCulture);
            }
        }
        
        public static string Unpin {
            get {
                return ResourceManager.GetString("Unpin", resourceCulture);
            }
        }
        
        public static string Unrestrict {
            get {
                return ResourceManager.GetString("Unrestrict", resourceCulture);
            }
        }
        
        public static string UnrestrictMessage {
            get {
                return ResourceManager.GetString("UnrestrictMessage", resourceCulture);
            }
        }
        
        public static string Unselect {
            get {
                return ResourceManager.GetString("Unselect", resourceCulture);
            }
        }
        
        public static string UnusedEquipment {
            get {
                return ResourceManager.GetString("UnusedEquipment", resourceCulture);
            }
        }
        
        public static string Up {
            get {
                return ResourceManager.GetString("Up", resourceCulture);
            }
        }
        
        public static string Update {
            get {
                return ResourceManager.GetString("Update", resourceCulture);
            }
        }
        
        public static string UpdateCallCategory {
            get {
                return ResourceManager.GetString("UpdateCallCategory", resourceCulture);
            }
        }
        
        public static string UpdateCategoryAll {
            get {
                return ResourceManager.GetString("UpdateCategoryAll", resourceCulture);
            }
        }
        
        public static string UpdateCategorySelected {
            get {
                return ResourceManager.GetString("UpdateCategorySelected", resourceCulture);
            }
        }
        
        public static string UpdateCurrencyError {
            get {
                return ResourceManager.GetString("UpdateCurrencyError", resourceCulture);
            }
        }
        
        public static string UpdateCurrencyRate {
            get {
                return ResourceManager.GetString("UpdateCurrencyRate", resourceCulture);
            }
        }
        
        public static string UpdateCurrencySuccess {
            get {
                return ResourceManager.GetString("UpdateCurrencySuccess", resourceCulture);
            }
        }
        
        public static string Updated {
            get {
                return ResourceManager.GetString("Updated", resourceCulture);
            }
        }
        
        public static string UpdateDate {
            get {
                return ResourceManager.GetString("UpdateDate", resourceCulture);
            }
        }
        
        public static string UpdateHistoryLabel {
            get {
                return ResourceManager.GetString("UpdateHistoryLabel", resourceCulture);
            }
        }
        
        public static string UpdateHistoryUrl {
            get {
                return ResourceManager.GetString("UpdateHistoryUrl", resourceCulture);
            }
        }
        
        public static string UpdateModalPart1 {
            get {
                return ResourceManager.GetString("UpdateModalPart1", resourceCulture);
            }
        }
        
        public static string UpdateModalPart2 {
            get {
                return ResourceManager.GetString("UpdateModalPart2", resourceCulture);
            }
        }
        
        public static string UpdateModalPart3 {
            get {
                return ResourceManager.GetString("UpdateModalPart3", resourceCulture);
            }
        }
        
        public static string UpdateModalTitle {
            get {
                return ResourceManager.GetString("UpdateModalTitle", resourceCulture);
            }
        }
        
        public static string UpdatePasswordFailedMsg {
            get {
                return ResourceManager.GetString("UpdatePasswordFailedMsg", resourceCulture);
            }
        }
        
        public static string UpdatePersonalData {
            get {
                return ResourceManager.GetString("UpdatePersonalData", resourceCulture);
            }
        }
        
        public static string UpdateRateIntervalDay {
            get {
                return ResourceManager.GetString("UpdateRateIntervalDay", resourceCulture);
            }
        }
        
        public static string UpdateRateIntervalMonth {
            get {
                return ResourceManager.GetString("UpdateRateIntervalMonth", resourceCulture);
            }
        }
        
        public static string UpdateRateIntervalNoInterval {
            get {
                return ResourceManager.GetString("UpdateRateIntervalNoInterval", resourceCulture);
            }
        }
        
        public static string UpdateRateIntervalWeek {
            get {
                return ResourceManager.GetString("UpdateRateIntervalWeek", resourceCulture);
            }
        }
        
        public static string UpdateRatePlan {
            get {
                return ResourceManager.GetString("UpdateRatePlan", resourceCulture);
            }
        }
        
        public static string UpdateRates {
            get {
                return ResourceManager.GetString("UpdateRates", resourceCulture);
            }
        }
        
        public static string UpdateSA {
            get {
                return ResourceManager.GetString("UpdateSA", resourceCulture);
            }
        }
        
        public static string UpdateSubscribers {
            get {
                return ResourceManager.GetString("UpdateSubscribers", resourceCulture);
            }
        }
        
        public static string UpdateTempFolder {
            get {
                return ResourceManager.GetString("UpdateTempFolder", resourceCulture);
            }
        }
        
        public static string UpdateUserFailedMsg {
            get {
                return ResourceManager.GetString("UpdateUserFailedMsg", resourceCulture);
            }
        }
        
        public static string UpdatingPersonalData {
            get {
                return ResourceManager.GetString("UpdatingPersonalData", resourceCulture);
            }
        }
        
        public static string Upload {
            get {
                return ResourceManager.GetString("Upload", resourceCulture);
            }
        }
        
        public static string UploadingFilesMsg {
            get {
                return ResourceManager.GetString("UploadingFilesMsg", resourceCulture);
            }
        }
        
        public static string UploadingTitle {
            get {
                return ResourceManager.GetString("UploadingTitle", resourceCulture);
            }
        }
        
        public static string UploadTestFile {
            get {
                return ResourceManager.GetString("UploadTestFile", resourceCulture);
            }
        }
        
        public static string Uptime {
            get {
                return ResourceManager.GetString("Uptime", resourceCulture);
            }
        }
        
        public static string UseAccounts {
            get {
                return ResourceManager.GetString("UseAccounts", resourceCulture);
            }
        }
        
        public static string UseClidAsOriginator {
            get {
                return ResourceManager.GetString("UseClidAsOriginator", resourceCulture);
            }
        }
        
        public static string Usecollecteddialnumber {
            get {
                return ResourceManager.GetString("Usecollecteddialnumber", resourceCulture);
            }
        }
        
        public static string Used {
            get {
                return ResourceManager.GetString("Used", resourceCulture);
            }
        }
        
        public static string UsedAbonents {
            get {
                return ResourceManager.GetString("UsedAbonents", resourceCulture);
            }
        }
        
        public static string UseDelimiterMsg {
            get {
                return ResourceManager.GetString("UseDelimiterMsg", resourceCulture);
            }
        }
        
        public static string UseDnPlanes {
            get {
                return ResourceManager.GetString("UseDnPlanes", resourceCulture);
            }
        }
        
        public static string UseFullUri {
            get {
                return ResourceManager.GetString("UseFullUri", resourceCulture);
            }
        }
        
        public static string UseGrouping {
            get {
                return ResourceManager.GetString("UseGrouping", resourceCulture);
            }
        }
        
        public static string UseOrigin {
            get {
                return ResourceManager.GetString("UseOrigin", resourceCulture);
            }
        }
        
        public static string UserAllowAllDepartments {
            get {
                return ResourceManager.GetString("UserAllowAllDepartments", resourceCulture);
            }
        }
        
        public static string UserAllowAllDevices {
            get {
                return ResourceManager.GetString("UserAllowAllDevices", resourceCulture);
            }
        }
        
        public static string UserBlocked {
            get {
                return ResourceManager.GetString("UserBlocked", resourceCulture);
            }
        }
        
        public static string UserBlockedAdminSubject {
            get {
                return ResourceManager.GetString("UserBlockedAdminSubject", resourceCulture);
            }
        }
        
        public static string UserBlockedAdminText {
            get {
                return ResourceManager.GetString("UserBlockedAdminText", resourceCulture);
            }
        }
        
        public static string UserBlockedMsg {
            get {
                return ResourceManager.GetString("UserBlockedMsg", resourceCulture);
            }
        }
        
        public static string UserDefaultAvatarBase64 {
            get {
                return ResourceManager.GetString("UserDefaultAvatarBase64", resourceCulture);
            }
        }
        
        public static string UseRealtimeCallMonitoring {
            get {
                return ResourceManager.GetString("UseRealtimeCallMonitoring", resourceCulture);
            }
        }
        
        public static string UserEditAN {
            get {
                return ResourceManager.GetString("UserEditAN", resourceCulture);
            }
        }
        
        public static string UserEditANM {
            get {
                return ResourceManager.GetString("UserEditANM", resourceCulture);
            }
        }
        
        public static string UserInfoAdmin {
            get {
                return ResourceManager.GetString("UserInfoAdmin", resourceCulture);
            }
        }
        
        public static string UserInfoBtn {
            get {
                return ResourceManager.GetString("UserInfoBtn", resourceCulture);
            }
        }
        
        public static string UserMastHaveRole {
            get {
                return ResourceManager.GetString("UserMastHaveRole", resourceCulture);
            }
        }
        
        public static string UserNotBlockedMsg {
            get {
                return ResourceManager.GetString("UserNotBlockedMsg", resourceCulture);
            }
        }
        
        public static string UserOriginToLocal {
            get {
                return ResourceManager.GetString("UserOriginToLocal", resourceCulture);
            }
        }
        
        public static string UserProfileAllDepts {
            get {
                return ResourceManager.GetString("UserProfileAllDepts", resourceCulture);
            }
        }
        
        public static string UserProfileAllMenuItems {
            get {
                return ResourceManager.GetString("UserProfileAllMenuItems", resourceCulture);
            }
        }
        
        public static string UserProfileCanEditAllDevices {
            get {
                return ResourceManager.GetString("UserProfileCanEditAllDevices", resourceCulture);
            }
        }
        
        public static string UserProfileCannotAnyDepartments {
            get {
                return ResourceManager.GetString("UserProfileCannotAnyDepartments", resourceCulture);
            }
        }
        
        public static string UserProfileCannotEnyDevaices {
            get {
                return ResourceManager.GetString("UserProfileCannotEnyDevaices", resourceCulture);
            }
        }
        
        public static string UserProfileCompliUser {
            get {
                return ResourceManager.GetString("UserProfileCompliUser", resourceCulture);
            }
        }
        
        public static string UserProfileDBAdmin {
            get {
                return ResourceManager.GetString("UserProfileDBAdmin", resourceCulture);
            }
        }
        
        public static string UserProfileDBUser {
            get {
                return ResourceManager.GetString("UserProfileDBUser", resourceCulture);
            }
        }
        
        public static string UserProfileDontAccessToDB {
            get {
                return ResourceManager.GetString("UserProfileDontAccessToDB", resourceCulture);
            }
        }
        
        public static string UserProfileFirbidenMenuItems {
            get {
                return ResourceManager.GetString("UserProfileFirbidenMenuItems", resourceCulture);
            }
        }
        
        public static string UserProfileFullAccess {
            get {
                return ResourceManager.GetString("UserProfileFullAccess", resourceCulture);
            }
        }
        
        public static string UserProfileOnlyThisDepartments {
            get {
                return ResourceManager.GetString("UserProfileOnlyThisDepartments", resourceCulture);
            }
        }
        
        public static string UserProfileOnlyThisDevices {
            get {
                return ResourceManager.GetString("UserProfileOnlyThisDevices", resourceCulture);
            }
        }
        
        public static string UserProfileRoles {
            get {
                return ResourceManager.GetString("UserProfileRoles", resourceCulture);
            }
        }
        
        public static string UserProfileSimpleUser {
            get {
                return ResourceManager.GetString("UserProfileSimpleUser", resourceCulture);
            }
        }
        
        public static string UserReadOnly {
            get {
                return ResourceManager.GetString("UserReadOnly", resourceCulture);
            }
        }
        
        public static string UserRightExpansion {
            get {
                return ResourceManager.GetString("UserRightExpansion", resourceCulture);
            }
        }
        
        public static string Users {
            get {
                return ResourceManager.GetString("Users", resourceCulture);
            }
        }
        
        public static string UserSaveError {
            get {
                return ResourceManager.GetString("UserSaveError", resourceCulture);
            }
        }
        
        public static string UsersEditADP {
            get {
                return ResourceManager.GetString("UsersEditADP", resourceCulture);
            }
        }
        
        public static string UsersEditADPM {
            get {
                return ResourceManager.GetString("UsersEditADPM", resourceCulture);
            }
        }
        
        public static string UsersEditADV {
            get {
                return ResourceManager.GetString("UsersEditADV", resourceCulture);
            }
        }
        
        public static string UsersEditADVM {
            get {
                return ResourceManager.GetString("UsersEditADVM", resourceCulture);
            }
        }
        
        public static string UsersEditAM {
            get {
                return ResourceManager.GetString("UsersEditAM", resourceCulture);
            }
        }
        
        public static string UsersEditAMM {
            get {
                return ResourceManager.GetString("UsersEditAMM", resourceCulture);
            }
        }
        
        public static string UsersEditAR {
            get {
                return ResourceManager.GetString("UsersEditAR", resourceCulture);
            }
        }
        
        public static string UsersEditARMsg {
            get {
                return ResourceManager.GetString("UsersEditARMsg", resourceCulture);
            }
        }
        
        public static string UsersEditChangePassword {
            get {
                return ResourceManager.GetString("UsersEditChangePassword", resourceCulture);
            }
        }
        
        public static string UsersEditEmail {
            get {
                return ResourceManager.GetString("UsersEditEmail", resourceCulture);
            }
        }
        
        public static string UsersEditEmailPlaceholder {
            get {
                return ResourceManager.GetString("UsersEditEmailPlaceholder", resourceCulture);
            }
        }
        
        public static string UsersEditName {
            get {
                return ResourceManager.GetString("UsersEditName", resourceCulture);
            }
        }
        
        public static string UsersEditNamePlaceholder {
            get {
                return ResourceManager.GetString("UsersEditNamePlaceholder", resourceCulture);
            }
        }
        
        public static string UsersEditNewPassword {
            get {
                return ResourceManager.GetString("UsersEditNewPassword", resourceCulture);
            }
        }
        
        public static string UsersEditPassword {
            get {
                return ResourceManager.GetString("UsersEditPassword", resourceCulture);
            }
        }
        
        public static string UsersEditPasswordConfirm {
            get {
                return ResourceManager.GetString("UsersEditPasswordConfirm", resourceCulture);
            }
        }
        
        public static string UsersEditPasswordConfirmPlaceholder {
            get {
                return ResourceManager.GetString("UsersEditPasswordConfirmPlaceholder", resourceCulture);
            }
        }
        
        public static string UsersEditPasswordPlaceholder {
            get {
                return ResourceManager.GetString("UsersEditPasswordPlaceholder", resourceCulture);
            }
        }
        
        public static string UsersEditTitle {
            get {
                return ResourceManager.GetString("UsersEditTitle", resourceCulture);
            }
        }
        
        public static string UsersNewTitle {
            get {
                return ResourceManager.GetString("UsersNewTitle", resourceCulture);
            }
        }
        
        public static string UserTwoRolesAtSameTime {
            get {
                return ResourceManager.GetString("UserTwoRolesAtSameTime", resourceCulture);
            }
        }
        
        public static string UserType {
            get {
                return ResourceManager.GetString("UserType", resourceCulture);
            }
        }
        
        public static string UserUnblock {
            get {
                return ResourceManager.GetString("UserUnblock", resourceCulture);
            }
        }
        
        public static string UsingoutpulsedCalledPartyNumber {
            get {
                return ResourceManager.GetString("UsingoutpulsedCalledPartyNumber", resourceCulture);
            }
        }
        
        public static string ValidationKey {
            get {
                return ResourceManager.GetString("ValidationKey", resourceCulture);
            }
        }
        
        public static string ValidationKeyPlaceholder {
            get {
                return ResourceManager.GetString("ValidationKeyPlaceholder", resourceCulture);
            }
        }
        
        public static string ValidIP {
            get {
                return ResourceManager.GetString("ValidIP", resourceCulture);
            }
        }
        
        public static string ValidServerError {
            get {
                return ResourceManager.GetString("ValidServerError", resourceCulture);
            }
        }
        
        public static string ValidTo {
            get {
                return ResourceManager.GetString("ValidTo", resourceCulture);
            }
        }
        
        public static string Value {
            get {
                return ResourceManager.GetString("Value", resourceCulture);
            }
        }
        
        public static string ValuePlaceholder {
            get {
                return ResourceManager.GetString("ValuePlaceholder", resourceCulture);
            }
        }
        
        public static string Variable {
            get {
                return ResourceManager.GetString("Variable", resourceCulture);
            }
        }
        
        public static string VAT {
            get {
                return ResourceManager.GetString("VAT", resourceCulture);
            }
        }
        
        public static string VATPlaceholder {
            get {
                return ResourceManager.GetString("VATPlaceholder", resourceCulture);
            }
        }
        
        public static string Version {
            get {
                return ResourceManager.GetString("Version", resourceCulture);
            }
        }
        
        public static string View {
            get {
                return ResourceManager.GetString("View", resourceCulture);
            }
        }
        
        public static string ViewAbonent {
            get {
                return ResourceManager.GetString("ViewAbonent", resourceCulture);
            }
        }
        
        public static string ViewAbonents {
            get {
                return ResourceManager.GetString("ViewAbonents", resourceCulture);
            }
        }
        
        public static string ViewActiveKeyProperties {
            get {
                return ResourceManager.GetString("ViewActiveKeyProperties", resourceCulture);
            }
        }
        
        public static string ViewAdvanced {
            get {
                return ResourceManager.GetString("ViewAdvanced", resourceCulture);
            }
        }
        
        public static string ViewAdvancedTab {
            get {
                return ResourceManager.GetString("ViewAdvancedTab", resourceCulture);
            }
        }
        
        public static string ViewAnd {
            get {
                return ResourceManager.GetString("ViewAnd", resourceCulture);
            }
        }
        
        public static string ViewAuthCode {
            get {
                return ResourceManager.GetString("ViewAuthCode", resourceCulture);
            }
        }
        
        public static string ViewAuthCodePlaceholder {
            get {
                return ResourceManager.GetString("ViewAuthCodePlaceholder", resourceCulture);
            }
        }
        
        public static string ViewAuthCodeTitle {
            get {
                return ResourceManager.GetString("ViewAuthCodeTitle", resourceCulture);
            }
        }
        
        public static string ViewCallAtributes {
            get {
                return ResourceManager.GetString("ViewCallAtributes", resourceCulture);
            }
        }
        
        public static string ViewCallAttributes {
            get {
                return ResourceManager.GetString("ViewCallAttributes", resourceCulture);
            }
        }
        
        public static string ViewCallDirection {
            get {
                return ResourceManager.GetString("ViewCallDirection", resourceCulture);
            }
        }
        
        public static string ViewCallDirections {
            get {
                return ResourceManager.GetString("ViewCallDirections", resourceCulture);
            }
        }
        
        public static string ViewCallDirectionsPlaceholder {
            get {
                return ResourceManager.GetString("ViewCallDirectionsPlaceholder", resourceCulture);
            }
        }
        
        public static string ViewCallsTitle {
            get {
                return ResourceManager.GetString("ViewCallsTitle", resourceCulture);
            }
        }
        
        public static string ViewCallsType {
            get {
                return ResourceManager.GetString("ViewCallsType", resourceCulture);
            }
        }
        
        public static string ViewCallType {
            get {
                return ResourceManager.GetString("ViewCallType", resourceCulture);
            }
        }
        
        public static string ViewCallTypesPlaceholder {
            get {
                return ResourceManager.GetString("ViewCallTypesPlaceholder", resourceCulture);
            }
        }
        
        public static string ViewCallTypetitle {
            get {
                return ResourceManager.GetString("ViewCallTypetitle", resourceCulture);
            }
        }
        
        public static string ViewCategory {
            get {
                return ResourceManager.GetString("ViewCategory", resourceCulture);
            }
        }
        
        public static string ViewCategoryTitle {
            get {
                return ResourceManager.GetString("ViewCategoryTitle", resourceCulture);
            }
        }
        
        public static string ViewCatPlaceholder {
            get {
                return ResourceManager.GetString("ViewCatPlaceholder", resourceCulture);
            }
        }
        
        public static string ViewCityPlaceholder {
            get {
                return ResourceManager.GetString("ViewCityPlaceholder", resourceCulture);
            }
        }
        
        public static string ViewConfig {
            get {
                return ResourceManager.GetString("ViewConfig", resourceCulture);
            }
        }
        
        public static string ViewCopyFromSahred {
            get {
                return ResourceManager.GetString("ViewCopyFromSahred", resourceCulture);
            }
        }
        
        public static string ViewCopyingSaveAs {
            get {
                return ResourceManager.GetString("ViewCopyingSaveAs", resourceCulture);
            }
        }
        
        public static string ViewCopyingTitle {
            get {
                return ResourceManager.GetString("ViewCopyingTitle", resourceCulture);
            }
        }
        
        public static string ViewCostFrom {
            get {
                return ResourceManager.GetString("ViewCostFrom", resourceCulture);
            }
        }
        
        public static string ViewCostFromTitle {
            get {
                return ResourceManager.GetString("ViewCostFromTitle", resourceCulture);
            }
        }
        
        public static string ViewCostPlaceholder {
            get {
                return ResourceManager.GetString("ViewCostPlaceholder", resourceCulture);
            }
        }
        
        public static string ViewCostTo {
            get {
                return ResourceManager.GetString("ViewCostTo", resourceCulture);
            }
        }
        
        public static string ViewCostToTitle {
            get {
                return ResourceManager.GetString("ViewCostToTitle", resourceCulture);
            }
        }
        
        public static string ViewCreateBasedTitle {
            get {
                return ResourceManager.GetString("ViewCreateBasedTitle", resourceCulture);
            }
        }
        
        public static string ViewCreateCalls {
            get {
                return ResourceManager.GetString("ViewCreateCalls", resourceCulture);
            }
        }
        
        public static string ViewCreateFilterBasedTitle {
            get {
                return ResourceManager.GetString("ViewCreateFilterBasedTitle", resourceCulture);
            }
        }
        
        public static string ViewCreateIP {
            get {
                return ResourceManager.GetString("ViewCreateIP", resourceCulture);
            }
        }
        
        public static string ViewCreateService {
            get {
                return ResourceManager.GetString("ViewCreateService", resourceCulture);
            }
        }
        
        public static string ViewCreatShared {
            get {
                return ResourceManager.GetString("ViewCreatShared", resourceCulture);
            }
        }
        
        public static string ViewCurrentFilter {
            get {
                return ResourceManager.GetString("ViewCurrentFilter", resourceCulture);
            }
        }
        
        public static string ViewDataexport {
            get {
                return ResourceManager.GetString("ViewDataexport", resourceCulture);
            }
        }
        
        public static string ViewDateTimeAttributes {
            get {
                return ResourceManager.GetString("ViewDateTimeAttributes", resourceCulture);
            }
        }
        
        public static string ViewDayType {
            get {
                return ResourceManager.GetString("ViewDayType", resourceCulture);
            }
        }
        
        public static string ViewDeleteSelected {
            get {
                return ResourceManager.GetString("ViewDeleteSelected", resourceCulture);
            }
        }
        
        public static string ViewDeleteSelectedRecords {
            get {
                return ResourceManager.GetString("ViewDeleteSelectedRecords", resourceCulture);
            }
        }
        
        public static string ViewDestination {
            get {
                return ResourceManager.GetString("ViewDestination", resourceCulture);
            }
        }
        
        public static string ViewDestinationTitle {
            get {
                return ResourceManager.GetString("ViewDestinationTitle", resourceCulture);
            }
        }
        
        public static string ViewDestinationValue {
            get {
                return ResourceManager.GetString("ViewDestinationValue", resourceCulture);
            }
        }
        
        public static string ViewDevices {
            get {
                return ResourceManager.GetString("ViewDevices", resourceCulture);
            }
        }
        
        public static string ViewDT {
            get {
                return ResourceManager.GetString("ViewDT", resourceCulture);
            }
        }
        
        public static string ViewDTAttributes {
            get {
                return ResourceManager.GetString("ViewDTAttributes", resourceCulture);
            }
        }
        
        public static string ViewDTPlaceholder {
            get {
                return ResourceManager.GetString("ViewDTPlaceholder", resourceCulture);
            }
        }
        
        public static string ViewDTTime {
            get {
                return ResourceManager.GetString("ViewDTTime", resourceCulture);
            }
        }
        
        public static string ViewDuration {
            get {
                return ResourceManager.GetString("ViewDuration", resourceCulture);
            }
        }
        
        public static string ViewDurationFrom {
            get {
                return ResourceManager.GetString("ViewDurationFrom", resourceCulture);
            }
        }
        
        public static string ViewDurationTo {
            get {
                return ResourceManager.GetString("ViewDurationTo", resourceCulture);
            }
        }
        
        public static string ViewEditBaseFilter {
            get {
                return ResourceManager.GetString("ViewEditBaseFilter", resourceCulture);
            }
        }
        
        public static string ViewEditFilter {
            get {
                return ResourceManager.GetString("ViewEditFilter", resourceCulture);
            }
        }
        
        public static string ViewEditSort {
            get {
                return ResourceManager.GetString("ViewEditSort", resourceCulture);
            }
        }
        
        public static string ViewEditSQL {
            get {
                return ResourceManager.GetString("ViewEditSQL", resourceCulture);
            }
        }
        
        public static string ViewEquipment {
            get {
                return ResourceManager.GetString("ViewEquipment", resourceCulture);
            }
        }
        
        public static string ViewExcludeSelection {
            get {
                return ResourceManager.GetString("ViewExcludeSelection", resourceCulture);
            }
        }
        
        public static string ViewFields {
            get {
                return ResourceManager.GetString("ViewFields", resourceCulture);
            }
        }
        
        public static string ViewFilter {
            get {
                return ResourceManager.GetString("ViewFilter", resourceCulture);
            }
        }
        
        public static string ViewFilterBase {
            get {
                return ResourceManager.GetString("ViewFilterBase", resourceCulture);
            }
        }
    }
}
