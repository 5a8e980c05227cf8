namespace QuataRo.Tariscope.WebAdministration.Resources {
    using System;
    
    
    /// <summary>
    ///   Clesse de ressource fortement typée destinée, entre autres choses, à la consultation des chaînes localisées.
    /// </summary>
    // Cette classe a été générée automatiquement par la classe StronglyTypedResourceBuilder
    // à l'aide d'un outil, tel que ResGen ou Visual Studio.
    // Pour ajouter ou supprimer un membre, modifiez votre fichier .ResX, puis réexécutez ResGen
    // avec l'option /str ou régénérez votre projet VS.
    public partial class Resource {
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Select Yes, No.
        /// </summary>
        public static string SelectYnM {
            get {
                return ResourceManager.GetString("SelectYnM", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Send.
        /// </summary>
        public static string Send {
            get {
                return ResourceManager.GetString("Send", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Send attributes.
        /// </summary>
        public static string SendAttributes {
            get {
                return ResourceManager.GetString("SendAttributes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Send.
        /// </summary>
        public static string SendBtn {
            get {
                return ResourceManager.GetString("SendBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Send email.
        /// </summary>
        public static string SendEmail {
            get {
                return ResourceManager.GetString("SendEmail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Send forecast to recipient email.
        /// </summary>
        public static string SendEmailForecast {
            get {
                return ResourceManager.GetString("SendEmailForecast", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Send forecast to recipient email.
        /// </summary>
        public static string SendEmailForecastOnlyEsist {
            get {
                return ResourceManager.GetString("SendEmailForecastOnlyEsist", resourceCulture);
            }
        }

        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sender address.
        /// </summary>
        public static string SenderAddress {
            get {
                return ResourceManager.GetString("SenderAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sender address....
        /// </summary>
        public static string SenderAddressPlaceholder {
            get {
                return ResourceManager.GetString("SenderAddressPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sender name.
        /// </summary>
        public static string SenderName {
            get {
                return ResourceManager.GetString("SenderName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sender name....
        /// </summary>
        public static string SenderNamePlaceholder {
            get {
                return ResourceManager.GetString("SenderNamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sender.
        /// </summary>
        public static string SenderTitle {
            get {
                return ResourceManager.GetString("SenderTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Test message sent to your email .
        /// </summary>
        public static string SentTestMessageText {
            get {
                return ResourceManager.GetString("SentTestMessageText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Serial Number.
        /// </summary>
        public static string SerialNumber {
            get {
                return ResourceManager.GetString("SerialNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Serial Number enabled.
        /// </summary>
        public static string SerialNumberEnabled {
            get {
                return ResourceManager.GetString("SerialNumberEnabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Serial port.
        /// </summary>
        public static string SerialPort {
            get {
                return ResourceManager.GetString("SerialPort", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Server.
        /// </summary>
        public static string Server {
            get {
                return ResourceManager.GetString("Server", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Address.
        /// </summary>
        public static string ServerAddress {
            get {
                return ResourceManager.GetString("ServerAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à CPU, %.
        /// </summary>
        public static string ServerCPU {
            get {
                return ResourceManager.GetString("ServerCPU", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Name.
        /// </summary>
        public static string ServerName {
            get {
                return ResourceManager.GetString("ServerName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter the server name....
        /// </summary>
        public static string ServerPlaceholder {
            get {
                return ResourceManager.GetString("ServerPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Servers.
        /// </summary>
        public static string Servers {
            get {
                return ResourceManager.GetString("Servers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Calling party.
        /// </summary>
        public static string ServerSide {
            get {
                return ResourceManager.GetString("ServerSide", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Version.
        /// </summary>
        public static string ServerVersion {
            get {
                return ResourceManager.GetString("ServerVersion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service.
        /// </summary>
        public static string Service {
            get {
                return ResourceManager.GetString("Service", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service fee every.
        /// </summary>
        public static string ServiceCare {
            get {
                return ResourceManager.GetString("ServiceCare", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Change the rate plan of services.
        /// </summary>
        public static string ServiceForRateChange {
            get {
                return ResourceManager.GetString("ServiceForRateChange", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Transfer services.
        /// </summary>
        public static string ServiceForTransfer {
            get {
                return ResourceManager.GetString("ServiceForTransfer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service                    .
        /// </summary>
        public static string ServiceID {
            get {
                return ResourceManager.GetString("ServiceID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à serviceIDforrecalculation.
        /// </summary>
        public static string ServiceIDforRecalculation {
            get {
                return ResourceManager.GetString("ServiceIDforRecalculation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service {0} launched succesfully.
        /// </summary>
        public static string ServiceLaunchedError {
            get {
                return ResourceManager.GetString("ServiceLaunchedError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service {0} can&apos;t be started .
        /// </summary>
        public static string ServiceLaunchedSuccess {
            get {
                return ResourceManager.GetString("ServiceLaunchedSuccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Services name can not be empty.
        /// </summary>
        public static string ServiceNameEmpty {
            get {
                return ResourceManager.GetString("ServiceNameEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service period.
        /// </summary>
        public static string ServicePeriod {
            get {
                return ResourceManager.GetString("ServicePeriod", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service &amp; Person.
        /// </summary>
        public static string ServicePerson {
            get {
                return ResourceManager.GetString("ServicePerson", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Kindly specify path to the &quot;Service prices&quot; file .
        /// </summary>
        public static string ServicePricesChoiceFile {
            get {
                return ResourceManager.GetString("ServicePricesChoiceFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Step 1. Select the catalogue with service price files, named &quot;Services Price List_date as of date of active prices, for which ID_n value from set range&quot; (for example, &quot;Service Price List_2015-08-01, DateID_1-999999.csv&quot;). Only the files provided by TARISCOPE should be used..
        /// </summary>
        public static string ServicePricesImportStep1 {
            get {
                return ResourceManager.GetString("ServicePricesImportStep1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Step 2. Select the file, which should be used to update single (current) set of prices..
        /// </summary>
        public static string ServicePricesImportStep2 {
            get {
                return ResourceManager.GetString("ServicePricesImportStep2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service rate.
        /// </summary>
        public static string ServiceRate {
            get {
                return ResourceManager.GetString("ServiceRate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Services.
        /// </summary>
        public static string Services {
            get {
                return ResourceManager.GetString("Services", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Services added.
        /// </summary>
        public static string ServicesAdded {
            get {
                return ResourceManager.GetString("ServicesAdded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Services count.
        /// </summary>
        public static string ServicesCount {
            get {
                return ResourceManager.GetString("ServicesCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Modification of services.
        /// </summary>
        public static string ServicesDateModifiers {
            get {
                return ResourceManager.GetString("ServicesDateModifiers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Services for day {0} {1,3:d} modified.
        /// </summary>
        public static string ServicesDayModifiedMessage {
            get {
                return ResourceManager.GetString("ServicesDayModifiedMessage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Services on extension.
        /// </summary>
        public static string ServicesOnExtension {
            get {
                return ResourceManager.GetString("ServicesOnExtension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Status.
        /// </summary>
        public static string ServiceStatus {
            get {
                return ResourceManager.GetString("ServiceStatus", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service {0} stopped successfully.
        /// </summary>
        public static string ServiceStoppedError {
            get {
                return ResourceManager.GetString("ServiceStoppedError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service {0} can&apos;t be stopped.
        /// </summary>
        public static string ServiceStoppedSuccess {
            get {
                return ResourceManager.GetString("ServiceStoppedSuccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Make it default?.
        /// </summary>
        public static string SetAsPrimaryMsg {
            get {
                return ResourceManager.GetString("SetAsPrimaryMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Set Column Visibility.
        /// </summary>
        public static string SetColVis {
            get {
                return ResourceManager.GetString("SetColVis", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Default Rate Plan.
        /// </summary>
        public static string SetDefaultRatePlan {
            get {
                return ResourceManager.GetString("SetDefaultRatePlan", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Default Tariff Plan.
        /// </summary>
        public static string SetDefaultTariffPlan {
            get {
                return ResourceManager.GetString("SetDefaultTariffPlan", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Personal settings.
        /// </summary>
        public static string SetPersonal {
            get {
                return ResourceManager.GetString("SetPersonal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Set As Primary.
        /// </summary>
        public static string SetPrimary {
            get {
                return ResourceManager.GetString("SetPrimary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Configuration.
        /// </summary>
        public static string Setting {
            get {
                return ResourceManager.GetString("Setting", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Settings.
        /// </summary>
        public static string Settings {
            get {
                return ResourceManager.GetString("Settings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Device address.
        /// </summary>
        public static string SettingsAddress {
            get {
                return ResourceManager.GetString("SettingsAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter the device address.
        /// </summary>
        public static string SettingsAddressPlaceholder {
            get {
                return ResourceManager.GetString("SettingsAddressPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Baud rate.
        /// </summary>
        public static string SettingsBaudRate {
            get {
                return ResourceManager.GetString("SettingsBaudRate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Data bits.
        /// </summary>
        public static string SettingsDataBits {
            get {
                return ResourceManager.GetString("SettingsDataBits", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Handshake.
        /// </summary>
        public static string SettingsHandshake {
            get {
                return ResourceManager.GetString("SettingsHandshake", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SFTP login.
        /// </summary>
        public static string SettingsLogin {
            get {
                return ResourceManager.GetString("SettingsLogin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter SFTP login for the device....
        /// </summary>
        public static string SettingsLoginPlaceholder {
            get {
                return ResourceManager.GetString("SettingsLoginPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Use an authenticated connection.
        /// </summary>
        public static string SettingsLoginReq {
            get {
                return ResourceManager.GetString("SettingsLoginReq", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SFTP login is required..
        /// </summary>
        public static string SettingsLoginReqPlaceholder {
            get {
                return ResourceManager.GetString("SettingsLoginReqPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Parity.
        /// </summary>
        public static string SettingsParity {
            get {
                return ResourceManager.GetString("SettingsParity", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Even.
        /// </summary>
        public static string SettingsParityEven {
            get {
                return ResourceManager.GetString("SettingsParityEven", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Mark.
        /// </summary>
        public static string SettingsParityMark {
            get {
                return ResourceManager.GetString("SettingsParityMark", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à None.
        /// </summary>
        public static string SettingsParityNone {
            get {
                return ResourceManager.GetString("SettingsParityNone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Odd.
        /// </summary>
        public static string SettingsParityOdd {
            get {
                return ResourceManager.GetString("SettingsParityOdd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Space.
        /// </summary>
        public static string SettingsParitySpace {
            get {
                return ResourceManager.GetString("SettingsParitySpace", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SFTP password.
        /// </summary>
        public static string SettingsPassword {
            get {
                return ResourceManager.GetString("SettingsPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter SFTP password for the device....
        /// </summary>
        public static string SettingsPasswordPlaceholder {
            get {
                return ResourceManager.GetString("SettingsPasswordPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Password is required.
        /// </summary>
        public static string SettingsPasswordReq {
            get {
                return ResourceManager.GetString("SettingsPasswordReq", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SFTP Password is required.
        /// </summary>
        public static string SettingsPasswordReqPlaceholder {
            get {
                return ResourceManager.GetString("SettingsPasswordReqPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Port.
        /// </summary>
        public static string SettingsPort {
            get {
                return ResourceManager.GetString("SettingsPort", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter the device port....
        /// </summary>
        public static string SettingsPort2Placeholder {
            get {
                return ResourceManager.GetString("SettingsPort2Placeholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Real-time monitoring.
        /// </summary>
        public static string SettingsRealtimMonitoring {
            get {
                return ResourceManager.GetString("SettingsRealtimMonitoring", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stop bits.
        /// </summary>
        public static string SettingsStopBits {
            get {
                return ResourceManager.GetString("SettingsStopBits", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Loading sftp settings..
        /// </summary>
        public static string SettingsTitle {
            get {
                return ResourceManager.GetString("SettingsTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Set up groups.
        /// </summary>
        public static string SetupGrouping {
            get {
                return ResourceManager.GetString("SetupGrouping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Multiple.
        /// </summary>
        public static string Several {
            get {
                return ResourceManager.GetString("Several", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Several directions.
        /// </summary>
        public static string SeveralDirections {
            get {
                return ResourceManager.GetString("SeveralDirections", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SFTP Server.
        /// </summary>
        public static string SFTPServer {
            get {
                return ResourceManager.GetString("SFTPServer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à QuataRo website.
        /// </summary>
        public static string SFWebsite {
            get {
                return ResourceManager.GetString("SFWebsite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Shared.
        /// </summary>
        public static string Share {
            get {
                return ResourceManager.GetString("Share", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Shared secret.
        /// </summary>
        public static string SharedSecret {
            get {
                return ResourceManager.GetString("SharedSecret", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à show.
        /// </summary>
        public static string show {
            get {
                return ResourceManager.GetString("show", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show active services only.
        /// </summary>
        public static string ShowActiveServices {
            get {
                return ResourceManager.GetString("ShowActiveServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show active subscribers only.
        /// </summary>
        public static string ShowActiveSubscribers {
            get {
                return ResourceManager.GetString("ShowActiveSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show added.
        /// </summary>
        public static string ShowAddedCalls {
            get {
                return ResourceManager.GetString("ShowAddedCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show all services.
        /// </summary>
        public static string ShowAllServices {
            get {
                return ResourceManager.GetString("ShowAllServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show all subscribers.
        /// </summary>
        public static string ShowAllSubscribers {
            get {
                return ResourceManager.GetString("ShowAllSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Call.
        /// </summary>
        public static string ShowCall {
            get {
                return ResourceManager.GetString("ShowCall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Calls View.
        /// </summary>
        public static string ShowCallsView {
            get {
                return ResourceManager.GetString("ShowCallsView", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show Date.
        /// </summary>
        public static string ShowDate {
            get {
                return ResourceManager.GetString("ShowDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Set filter.
        /// </summary>
        public static string ShowFilter {
            get {
                return ResourceManager.GetString("ShowFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Filter.
        /// </summary>
        public static string ShowFilterTitle {
            get {
                return ResourceManager.GetString("ShowFilterTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show Free DNs.
        /// </summary>
        public static string ShowFreeDns {
            get {
                return ResourceManager.GetString("ShowFreeDns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show free numbers.
        /// </summary>
        public static string ShowFreeNumbers {
            get {
                return ResourceManager.GetString("ShowFreeNumbers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à IP Trafic View.
        /// </summary>
        public static string ShowIPTrafficView {
            get {
                return ResourceManager.GetString("ShowIPTrafficView", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show the last record in sequence.
        /// </summary>
        public static string ShowLastRecordInSequence {
            get {
                return ResourceManager.GetString("ShowLastRecordInSequence", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show the legend.
        /// </summary>
        public static string ShowLegend {
            get {
                return ResourceManager.GetString("ShowLegend", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à List.
        /// </summary>
        public static string ShowList {
            get {
                return ResourceManager.GetString("ShowList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show List View.
        /// </summary>
        public static string ShowListView {
            get {
                return ResourceManager.GetString("ShowListView", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show numbers.
        /// </summary>
        public static string ShowNumbers {
            get {
                return ResourceManager.GetString("ShowNumbers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show occupied numbers.
        /// </summary>
        public static string ShowOccupiedNumbers {
            get {
                return ResourceManager.GetString("ShowOccupiedNumbers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show percentage.
        /// </summary>
        public static string ShowPercentage {
            get {
                return ResourceManager.GetString("ShowPercentage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show seconds.
        /// </summary>
        public static string ShowSeconds {
            get {
                return ResourceManager.GetString("ShowSeconds", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers.
        /// </summary>
        public static string ShowSubscribers {
            get {
                return ResourceManager.GetString("ShowSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show summary line.
        /// </summary>
        public static string ShowSummaryLine {
            get {
                return ResourceManager.GetString("ShowSummaryLine", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Table.
        /// </summary>
        public static string ShowTableExtensions {
            get {
                return ResourceManager.GetString("ShowTableExtensions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Table.
        /// </summary>
        public static string ShowTableSubscribers {
            get {
                return ResourceManager.GetString("ShowTableSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tree.
        /// </summary>
        public static string ShowTree {
            get {
                return ResourceManager.GetString("ShowTree", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tree.
        /// </summary>
        public static string ShowTreeSubscribers {
            get {
                return ResourceManager.GetString("ShowTreeSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show Tree View.
        /// </summary>
        public static string ShowTreeView {
            get {
                return ResourceManager.GetString("ShowTreeView", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show inactive subscribers only.
        /// </summary>
        public static string ShowUnactiveSubscribers {
            get {
                return ResourceManager.GetString("ShowUnactiveSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Shutdown.
        /// </summary>
        public static string Shutdown {
            get {
                return ResourceManager.GetString("Shutdown", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Single + DN.
        /// </summary>
        public static string SingleDN {
            get {
                return ResourceManager.GetString("SingleDN", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Single File.
        /// </summary>
        public static string SingleFile {
            get {
                return ResourceManager.GetString("SingleFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Size.
        /// </summary>
        public static string Size {
            get {
                return ResourceManager.GetString("Size", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Provider time &lt; %, (hour).
        /// </summary>
        public static string SizeOfProviderTime {
            get {
                return ResourceManager.GetString("SizeOfProviderTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Skip argument.
        /// </summary>
        public static string SkipArgument {
            get {
                return ResourceManager.GetString("SkipArgument", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Skip call.
        /// </summary>
        public static string SkipCall {
            get {
                return ResourceManager.GetString("SkipCall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Skip d records.
        /// </summary>
        public static string SkipDRecords {
            get {
                return ResourceManager.GetString("SkipDRecords", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Skip empty days.
        /// </summary>
        public static string SkipEmptyDays {
            get {
                return ResourceManager.GetString("SkipEmptyDays", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Skip empty days....
        /// </summary>
        public static string SkipEmptyDaysPlaceholder {
            get {
                return ResourceManager.GetString("SkipEmptyDaysPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Skip rows in the VCE/WCE query results.
        /// </summary>
        public static string SkipRowsVCE {
            get {
                return ResourceManager.GetString("SkipRowsVCE", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à QuataRo Phone.
        /// </summary>
        public static string Skype {
            get {
                return ResourceManager.GetString("Skype", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Smart assistant.
        /// </summary>
        public static string SmartAssistant {
            get {
                return ResourceManager.GetString("SmartAssistant", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Click to start working with Smart Grouping system.
        /// </summary>
        public static string SmartAssistantDesc {
            get {
                return ResourceManager.GetString("SmartAssistantDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Advice.
        /// </summary>
        public static string SmartGroupaAdvice {
            get {
                return ResourceManager.GetString("SmartGroupaAdvice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Alert.
        /// </summary>
        public static string SmartGroupaAlert {
            get {
                return ResourceManager.GetString("SmartGroupaAlert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Smart grouping.
        /// </summary>
        public static string SmartGrouping {
            get {
                return ResourceManager.GetString("SmartGrouping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Smart Grouping Wizard.
        /// </summary>
        public static string SmartGroupingWizard {
            get {
                return ResourceManager.GetString("SmartGroupingWizard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SMTP Authentication is required.
        /// </summary>
        public static string SMTPAuthReq {
            get {
                return ResourceManager.GetString("SMTPAuthReq", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SMTP authentication.
        /// </summary>
        public static string SMTPAuthTitle {
            get {
                return ResourceManager.GetString("SMTPAuthTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SMTP user.
        /// </summary>
        public static string SMTPAuthUser {
            get {
                return ResourceManager.GetString("SMTPAuthUser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SMTP user password.
        /// </summary>
        public static string SMTPAuthUserPassword {
            get {
                return ResourceManager.GetString("SMTPAuthUserPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter SMTP user password....
        /// </summary>
        public static string SMTPAuthUserPasswordPlaceholder {
            get {
                return ResourceManager.GetString("SMTPAuthUserPasswordPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter SMTP user....
        /// </summary>
        public static string SMTPAuthUserPlaceholder {
            get {
                return ResourceManager.GetString("SMTPAuthUserPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Use TLS.
        /// </summary>
        public static string SMTPAuthUseTLS {
            get {
                return ResourceManager.GetString("SMTPAuthUseTLS", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Smart Phone.
        /// </summary>
        public static string QuataRoPhone {
            get {
                return ResourceManager.GetString("QuataRoPhone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Something went wrong.
        /// </summary>
        public static string SomethingWentWrong {
            get {
                return ResourceManager.GetString("SomethingWentWrong", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Auto.
        /// </summary>
        public static string SourceAuto {
            get {
                return ResourceManager.GetString("SourceAuto", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Extension.
        /// </summary>
        public static string SourceExtension {
            get {
                return ResourceManager.GetString("SourceExtension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à External number.
        /// </summary>
        public static string SourceExternalnumber {
            get {
                return ResourceManager.GetString("SourceExternalnumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Group.
        /// </summary>
        public static string SourceGroup {
            get {
                return ResourceManager.GetString("SourceGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Contents.
        /// </summary>
        public static string SourceList {
            get {
                return ResourceManager.GetString("SourceList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscriber.
        /// </summary>
        public static string SourceSubscriber {
            get {
                return ResourceManager.GetString("SourceSubscriber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Trunk or gateway.
        /// </summary>
        public static string SourceTrunkorgateway {
            get {
                return ResourceManager.GetString("SourceTrunkorgateway", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL statement.
        /// </summary>
        public static string SqlDescription {
            get {
                return ResourceManager.GetString("SqlDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL expression to filter calls.
        /// </summary>
        public static string SQLFilterCalls {
            get {
                return ResourceManager.GetString("SQLFilterCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL expression to filter services.
        /// </summary>
        public static string SQLFilterServices {
            get {
                return ResourceManager.GetString("SQLFilterServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL expression to filter traffic.
        /// </summary>
        public static string SQLFilterTraffic {
            get {
                return ResourceManager.GetString("SQLFilterTraffic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Leave empty to have no effect.
        /// </summary>
        public static string SQLPlaceholder {
            get {
                return ResourceManager.GetString("SQLPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL queries.
        /// </summary>
        public static string SQLQueries {
            get {
                return ResourceManager.GetString("SQLQueries", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL query for exporting.
        /// </summary>
        public static string SQLQueryExport {
            get {
                return ResourceManager.GetString("SQLQueryExport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL query for export CDRs restriction.
        /// </summary>
        public static string SQLQueryExportRestrition {
            get {
                return ResourceManager.GetString("SQLQueryExportRestrition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL query for VMS integration.
        /// </summary>
        public static string SQLQueryToDB {
            get {
                return ResourceManager.GetString("SQLQueryToDB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Replacing strings in SQL query.
        /// </summary>
        public static string SQLReplace {
            get {
                return ResourceManager.GetString("SQLReplace", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL Server connection string.
        /// </summary>
        public static string SqlServerConnection {
            get {
                return ResourceManager.GetString("SqlServerConnection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL Server connection error. Try using SQL Server text auth..
        /// </summary>
        public static string SQLServerConnectionError {
            get {
                return ResourceManager.GetString("SQLServerConnectionError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SSH client.
        /// </summary>
        public static string SSHClient {
            get {
                return ResourceManager.GetString("SSHClient", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Standard.
        /// </summary>
        public static string Standard {
            get {
                return ResourceManager.GetString("Standard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Standard and secondary.
        /// </summary>
        public static string Standardandsecondary {
            get {
                return ResourceManager.GetString("Standardandsecondary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Startup.
        /// </summary>
        public static string Start {
            get {
                return ResourceManager.GetString("Start", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start.
        /// </summary>
        public static string Start2 {
            get {
                return ResourceManager.GetString("Start2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start all.
        /// </summary>
        public static string StartAll {
            get {
                return ResourceManager.GetString("StartAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start all installed.
        /// </summary>
        public static string StartAllInstalled {
            get {
                return ResourceManager.GetString("StartAllInstalled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start.
        /// </summary>
        public static string StartBtn {
            get {
                return ResourceManager.GetString("StartBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start coordinates.
        /// </summary>
        public static string StartCoord {
            get {
                return ResourceManager.GetString("StartCoord", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start date.
        /// </summary>
        public static string StartDate {
            get {
                return ResourceManager.GetString("StartDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start from date.
        /// </summary>
        public static string StartFromDate {
            get {
                return ResourceManager.GetString("StartFromDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start import.
        /// </summary>
        public static string StartImport {
            get {
                return ResourceManager.GetString("StartImport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start month debt from day.
        /// </summary>
        public static string StartMonthDebt {
            get {
                return ResourceManager.GetString("StartMonthDebt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start month debt.
        /// </summary>
        public static string StartMonthDebtTitle {
            get {
                return ResourceManager.GetString("StartMonthDebtTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start period.
        /// </summary>
        public static string StartPeriod {
            get {
                return ResourceManager.GetString("StartPeriod", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Start.
        /// </summary>
        public static string StartWizardBtn {
            get {
                return ResourceManager.GetString("StartWizardBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à State.
        /// </summary>
        public static string State {
            get {
                return ResourceManager.GetString("State", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Statistics.
        /// </summary>
        public static string Statistics {
            get {
                return ResourceManager.GetString("Statistics", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Statistics for.
        /// </summary>
        public static string StatisticsFor {
            get {
                return ResourceManager.GetString("StatisticsFor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Statistics in all directions.
        /// </summary>
        public static string StatisticsInallDirections {
            get {
                return ResourceManager.GetString("StatisticsInallDirections", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Status.
        /// </summary>
        public static string Status {
            get {
                return ResourceManager.GetString("Status", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Step.
        /// </summary>
        public static string Step {
            get {
                return ResourceManager.GetString("Step", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stop.
        /// </summary>
        public static string Stop {
            get {
                return ResourceManager.GetString("Stop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stop all.
        /// </summary>
        public static string StopAll {
            get {
                return ResourceManager.GetString("StopAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Information. Do you want to override the current setting and automatically start all services for selected configurations?.
        /// </summary>
        public static string StopAllMsg {
            get {
                return ResourceManager.GetString("StopAllMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stop service before edit it!.
        /// </summary>
        public static string StopBeforeEditMsg {
            get {
                return ResourceManager.GetString("StopBeforeEditMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stop import, all the database were failed!.
        /// </summary>
        public static string StopBeforeImport {
            get {
                return ResourceManager.GetString("StopBeforeImport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Automatically stop first error.
        /// </summary>
        public static string StopFirstError {
            get {
                return ResourceManager.GetString("StopFirstError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stoping.
        /// </summary>
        public static string Stoping {
            get {
                return ResourceManager.GetString("Stoping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Stopping task may take up to one minute to complete...
        /// </summary>
        public static string StopTaskMessage {
            get {
                return ResourceManager.GetString("StopTaskMessage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Can&apos;t save changes to the &quot;Watchdog&quot; during the editing. It will not work correctly!.
        /// </summary>
        public static string StopWatchdogEditing {
            get {
                return ResourceManager.GetString("StopWatchdogEditing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Street.
        /// </summary>
        public static string Street {
            get {
                return ResourceManager.GetString("Street", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Street address....
        /// </summary>
        public static string StreetPlaceholder {
            get {
                return ResourceManager.GetString("StreetPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Strong.
        /// </summary>
        public static string StrongText {
            get {
                return ResourceManager.GetString("StrongText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subdepartments.
        /// </summary>
        public static string Subdepartments {
            get {
                return ResourceManager.GetString("Subdepartments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subdepartments count.
        /// </summary>
        public static string SubdepartmentsCount {
            get {
                return ResourceManager.GetString("SubdepartmentsCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers and Billing.
        /// </summary>
        public static string SubsAndBilling {
            get {
                return ResourceManager.GetString("SubsAndBilling", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscriber.
        /// </summary>
        public static string Subscriber {
            get {
                return ResourceManager.GetString("Subscriber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Email.
        /// </summary>
        public static string SubscriberEmail {
            get {
                return ResourceManager.GetString("SubscriberEmail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Get a Subscriber main information..
        /// </summary>
        public static string SubscriberGetDescription {
            get {
                return ResourceManager.GetString("SubscriberGetDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscriber-ID.
        /// </summary>
        public static string SubscriberID {
            get {
                return ResourceManager.GetString("SubscriberID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Find by Subscriber ID.
        /// </summary>
        public static string SubscriberIDFind {
            get {
                return ResourceManager.GetString("SubscriberIDFind", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter the Subscriber ID....
        /// </summary>
        public static string SubscriberIDPlaceholder {
            get {
                return ResourceManager.GetString("SubscriberIDPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscriber ID&apos;s.
        /// </summary>
        public static string SubscriberIDs {
            get {
                return ResourceManager.GetString("SubscriberIDs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à List of subscribers in the complete organization structure.
        /// </summary>
        public static string SubscriberListDepartmentDescription {
            get {
                return ResourceManager.GetString("SubscriberListDepartmentDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à List of subscribers of a specific department.
        /// </summary>
        public static string SubscriberListNodeDescription {
            get {
                return ResourceManager.GetString("SubscriberListNodeDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Name.
        /// </summary>
        public static string SubscriberName {
            get {
                return ResourceManager.GetString("SubscriberName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers.
        /// </summary>
        public static string Subscribers {
            get {
                return ResourceManager.GetString("Subscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers and departments.
        /// </summary>
        public static string Subscribersanddepartments {
            get {
                return ResourceManager.GetString("Subscribersanddepartments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers and rates.
        /// </summary>
        public static string SubscribersAndRates {
            get {
                return ResourceManager.GetString("SubscribersAndRates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers and tariffs.
        /// </summary>
        public static string SubscribersAndTariffs {
            get {
                return ResourceManager.GetString("SubscribersAndTariffs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers &amp; Services.
        /// </summary>
        public static string SubscriberService {
            get {
                return ResourceManager.GetString("SubscriberService", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers of.
        /// </summary>
        public static string Subscribersof {
            get {
                return ResourceManager.GetString("Subscribersof", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscribers only.
        /// </summary>
        public static string Subscribersonly {
            get {
                return ResourceManager.GetString("Subscribersonly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Account ID.
        /// </summary>
        public static string SubscriberTableFullAccount {
            get {
                return ResourceManager.GetString("SubscriberTableFullAccount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All extensions.
        /// </summary>
        public static string SubscriberTableFullAllExtensions {
            get {
                return ResourceManager.GetString("SubscriberTableFullAllExtensions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Account Balance.
        /// </summary>
        public static string SubscriberTableFullBalance {
            get {
                return ResourceManager.GetString("SubscriberTableFullBalance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscription date.
        /// </summary>
        public static string SubscriberTableFullConnDate {
            get {
                return ResourceManager.GetString("SubscriberTableFullConnDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Contract no..
        /// </summary>
        public static string SubscriberTableFullContract {
            get {
                return ResourceManager.GetString("SubscriberTableFullContract", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Contract date.
        /// </summary>
        public static string SubscriberTableFullContractDate {
            get {
                return ResourceManager.GetString("SubscriberTableFullContractDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Contract No..
        /// </summary>
        public static string SubscriberTableFullContractPlaceholder {
            get {
                return ResourceManager.GetString("SubscriberTableFullContractPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Description.
        /// </summary>
        public static string SubscriberTableFullDescription {
            get {
                return ResourceManager.GetString("SubscriberTableFullDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Dis. Date.
        /// </summary>
        public static string SubscriberTableFullDisDate {
            get {
                return ResourceManager.GetString("SubscriberTableFullDisDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Extension.
        /// </summary>
        public static string SubscriberTableFullExtension {
            get {
                return ResourceManager.GetString("SubscriberTableFullExtension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Description.
        /// </summary>
        public static string SubscriberTableFullExtensionDescription {
            get {
                return ResourceManager.GetString("SubscriberTableFullExtensionDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Additional info.
        /// </summary>
        public static string SubscriberTableFullInfo {
            get {
                return ResourceManager.GetString("SubscriberTableFullInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Name.
        /// </summary>
        public static string SubscriberTableFullName {
            get {
                return ResourceManager.GetString("SubscriberTableFullName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Tariff plan.
        /// </summary>
        public static string SubscriberTableFullPlan {
            get {
                return ResourceManager.GetString("SubscriberTableFullPlan", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Total extensions.
        /// </summary>
        public static string SubscriberTableFullTotalExtensions {
            get {
                return ResourceManager.GetString("SubscriberTableFullTotalExtensions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Status.
        /// </summary>
        public static string SubscriberType {
            get {
                return ResourceManager.GetString("SubscriberType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Modify ore edit a current Subscriber information..
        /// </summary>
        public static string SubscriberUpdateDescription {
            get {
                return ResourceManager.GetString("SubscriberUpdateDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscription to.
        /// </summary>
        public static string SubscriptionTo {
            get {
                return ResourceManager.GetString("SubscriptionTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Please choose a suitable Rate Plan for the Subscriber and the Service Set.
        /// </summary>
        public static string SubWizardMsgTab1 {
            get {
                return ResourceManager.GetString("SubWizardMsgTab1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Please select the Service Set from the list.
        /// </summary>
        public static string SubWizardMsgTab2 {
            get {
                return ResourceManager.GetString("SubWizardMsgTab2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Subscription Wizard.
        /// </summary>
        public static string SubWizardTitleTab1 {
            get {
                return ResourceManager.GetString("SubWizardTitleTab1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Success!.
        /// </summary>
        public static string SuccessTitle {
            get {
                return ResourceManager.GetString("SuccessTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Data is successfully updated!.
        /// </summary>
        public static string SuccessUpdate {
            get {
                return ResourceManager.GetString("SuccessUpdate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Summary.
        /// </summary>
        public static string Summary {
            get {
                return ResourceManager.GetString("Summary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sunday.
        /// </summary>
        public static string Sunday {
            get {
                return ResourceManager.GetString("Sunday", resourceCulture);
            }
        }
    }
}
