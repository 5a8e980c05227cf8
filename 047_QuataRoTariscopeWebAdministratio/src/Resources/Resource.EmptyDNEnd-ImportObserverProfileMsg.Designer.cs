namespace QuataRo.Tariscope.WebAdministration.Resources {
    
    
    public partial class Resource {
        
        /// <summary>
        ///   Looks up a localized string similar to Дата окончания.
        /// </summary>
        public static string EmptyDNEnd {
            get {
                return ResourceManager.GetString("EmptyDNEnd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Наименование для поиска/замены.
        /// </summary>
        public static string EmptyDNName {
            get {
                return ResourceManager.GetString("EmptyDNName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Дата начала.
        /// </summary>
        public static string EmptyDNStart {
            get {
                return ResourceManager.GetString("EmptyDNStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Действие не выполнено, так как адрес администратора не установлен. Пожалуйста обратитесь к системному администратору.
        /// </summary>
        public static string EmptyEmailAdminMsg {
            get {
                return ResourceManager.GetString("EmptyEmailAdminMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Группа не выбрана.
        /// </summary>
        public static string EmptyGroupHiddentMsg {
            get {
                return ResourceManager.GetString("EmptyGroupHiddentMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Группа не выбрана, что не может привести к корректному заполнению отчета.
        ///Продолжить заполнение отчета?.
        /// </summary>
        public static string EmptyGroupsMsg {
            get {
                return ResourceManager.GetString("EmptyGroupsMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл журнала пуст.
        /// </summary>
        public static string EmptyLogFile {
            get {
                return ResourceManager.GetString("EmptyLogFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя не должно быть пустым. Укажите имя и повторите попытку.
        /// </summary>
        public static string EmptyName {
            get {
                return ResourceManager.GetString("EmptyName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Список протоколов не может быть пустым.
        /// </summary>
        public static string EmptyNetFlowCollectorProts {
            get {
                return ResourceManager.GetString("EmptyNetFlowCollectorProts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Название оборудования не может быть пустым.
        /// </summary>
        public static string EmptyNodeName {
            get {
                return ResourceManager.GetString("EmptyNodeName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Поле должно быть заполнено и быть > 0.
        /// </summary>
        public static string EmptyOrZeroMsg {
            get {
                return ResourceManager.GetString("EmptyOrZeroMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пароль не может быть пустым.
        /// </summary>
        public static string EmptyPasswordValidation {
            get {
                return ResourceManager.GetString("EmptyPasswordValidation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Выберите код страны.
        /// </summary>
        public static string EmptyPhoneCode {
            get {
                return ResourceManager.GetString("EmptyPhoneCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отчет не выбран. Выберите отчет из списка.
        /// </summary>
        public static string EmptyPredictionReport {
            get {
                return ResourceManager.GetString("EmptyPredictionReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Содержимое отчета пусто.
        /// </summary>
        public static string EmptyReportContent {
            get {
                return ResourceManager.GetString("EmptyReportContent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тело запроса пусто.
        /// </summary>
        public static string EmptyRequestBody {
            get {
                return ResourceManager.GetString("EmptyRequestBody", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите текст/телефон для поиска.
        /// </summary>
        public static string EmptySearchText {
            get {
                return ResourceManager.GetString("EmptySearchText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Задание для экспортирования не выбрано.
        /// </summary>
        public static string EmptyTask {
            get {
                return ResourceManager.GetString("EmptyTask", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Разрешить.
        /// </summary>
        public static string Enable {
            get {
                return ResourceManager.GetString("Enable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Активен.
        /// </summary>
        public static string EnabledField {
            get {
                return ResourceManager.GetString("EnabledField", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Включать разделы.
        /// </summary>
        public static string EnablePartitions {
            get {
                return ResourceManager.GetString("EnablePartitions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Включить расчет платежей.
        /// </summary>
        public static string EnablePayments {
            get {
                return ResourceManager.GetString("EnablePayments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Включить планировщик Tariscope.
        /// </summary>
        public static string EnableTariscopeScheduler {
            get {
                return ResourceManager.GetString("EnableTariscopeScheduler", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Окончание.
        /// </summary>
        public static string End {
            get {
                return ResourceManager.GetString("End", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Дата окончания.
        /// </summary>
        public static string EndDate {
            get {
                return ResourceManager.GetString("EndDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Окончание.
        /// </summary>
        public static string EndDebt {
            get {
                return ResourceManager.GetString("EndDebt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Конец поддержки.
        /// </summary>
        public static string EndOfSupport {
            get {
                return ResourceManager.GetString("EndOfSupport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Окончание периода.
        /// </summary>
        public static string EndPeriod {
            get {
                return ResourceManager.GetString("EndPeriod", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Конечный комментарий.
        /// </summary>
        public static string EndСomment {
            get {
                return ResourceManager.GetString("EndСomment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите конечне комментарий в свободной форме.
        /// </summary>
        public static string EndСommentPlaceholder {
            get {
                return ResourceManager.GetString("EndСommentPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Введите IP-адрес.
        /// </summary>
        public static string EnterIP {
            get {
                return ResourceManager.GetString("EnterIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Введите IP-адреса вашего сервера построчно (по одному адресу в строке).
        ///Например 192.168.160.11.
        /// </summary>
        public static string EnterListOfIP {
            get {
                return ResourceManager.GetString("EnterListOfIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Оборудование.
        /// </summary>
        public static string Equipment {
            get {
                return ResourceManager.GetString("Equipment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя оборудования не может быть пустым.
        /// </summary>
        public static string EquipmentEmptyName {
            get {
                return ResourceManager.GetString("EquipmentEmptyName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID оборудования (DestID).
        /// </summary>
        public static string EquipmentID {
            get {
                return ResourceManager.GetString("EquipmentID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Найти ID оборудования.
        /// </summary>
        public static string EquipmentIDFind {
            get {
                return ResourceManager.GetString("EquipmentIDFind", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите DestId (ID оборудования).
        /// </summary>
        public static string EquipmentIDPlaceholder {
            get {
                return ResourceManager.GetString("EquipmentIDPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Управление оборудованием.
        /// </summary>
        public static string EquipmentManagement {
            get {
                return ResourceManager.GetString("EquipmentManagement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Название оборудования.
        /// </summary>
        public static string EquipmentName {
            get {
                return ResourceManager.GetString("EquipmentName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Оборудование не создано.
        /// </summary>
        public static string EquipmentNotCreated {
            get {
                return ResourceManager.GetString("EquipmentNotCreated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to АТС/Операторы.
        /// </summary>
        public static string Equipments {
            get {
                return ResourceManager.GetString("Equipments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Оборудования сети.
        /// </summary>
        public static string EquipmentsNetwork {
            get {
                return ResourceManager.GetString("EquipmentsNetwork", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип оборудования.
        /// </summary>
        public static string EquipmentType {
            get {
                return ResourceManager.GetString("EquipmentType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ошибка.
        /// </summary>
        public static string Error {
            get {
                return ResourceManager.GetString("Error", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Исправлено ошибок.
        /// </summary>
        public static string ErrorFixed {
            get {
                return ResourceManager.GetString("ErrorFixed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ошибка.
        /// </summary>
        public static string ErrorTitle {
            get {
                return ResourceManager.GetString("ErrorTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Добавить подотделение.
        /// </summary>
        public static string EvenRowNewSub {
            get {
                return ResourceManager.GetString("EvenRowNewSub", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Настройка событий.
        /// </summary>
        public static string EventSettings {
            get {
                return ResourceManager.GetString("EventSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип события.
        /// </summary>
        public static string EventType {
            get {
                return ResourceManager.GetString("EventType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Каждые.
        /// </summary>
        public static string EveryInterval {
            get {
                return ResourceManager.GetString("EveryInterval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пример.
        /// </summary>
        public static string Example {
            get {
                return ResourceManager.GetString("Example", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пример использования.
        /// </summary>
        public static string ExampleUsage {
            get {
                return ResourceManager.GetString("ExampleUsage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Выполнить.
        /// </summary>
        public static string Execute {
            get {
                return ResourceManager.GetString("Execute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Существующие.
        /// </summary>
        public static string Existing {
            get {
                return ResourceManager.GetString("Existing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Выход.
        /// </summary>
        public static string Exit {
            get {
                return ResourceManager.GetString("Exit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вы действительно хотите выйти?.
        /// </summary>
        public static string ExitMsg {
            get {
                return ResourceManager.GetString("ExitMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Большинство данных заблокировано демо-версией, выход перенаправит вас на страницу обновления или авторизации. Действительно выйти?.
        /// </summary>
        public static string ExitMsg2 {
            get {
                return ResourceManager.GetString("ExitMsg2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Развернуть все.
        /// </summary>
        public static string ExpandAll {
            get {
                return ResourceManager.GetString("ExpandAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Истечёт через.
        /// </summary>
        public static string ExpiredAgo {
            get {
                return ResourceManager.GetString("ExpiredAgo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Экспорт.
        /// </summary>
        public static string Export {
            get {
                return ResourceManager.GetString("Export", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Экспортировать все.
        /// </summary>
        public static string ExportAll {
            get {
                return ResourceManager.GetString("ExportAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Профиль экспорта.
        /// </summary>
        public static string ExportProfile {
            get {
                return ResourceManager.GetString("ExportProfile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Источник.
        /// </summary>
        public static string ExportProvider {
            get {
                return ResourceManager.GetString("ExportProvider", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пользователи.
        /// </summary>
        public static string ExportSubscribers {
            get {
                return ResourceManager.GetString("ExportSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Экспортировать.
        /// </summary>
        public static string ExportTitle {
            get {
                return ResourceManager.GetString("ExportTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип экспорта.
        /// </summary>
        public static string ExportTo {
            get {
                return ResourceManager.GetString("ExportTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Экспортировать в Файл.
        /// </summary>
        public static string ExportToFile {
            get {
                return ResourceManager.GetString("ExportToFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Расширенная длина (цифры в начале номера).
        /// </summary>
        public static string ExtendedDigitLength {
            get {
                return ResourceManager.GetString("ExtendedDigitLength", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Список или диапазон пуст.
        /// </summary>
        public static string ExtensionEmpty {
            get {
                return ResourceManager.GetString("ExtensionEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Добавочный/IP-адрес.
        /// </summary>
        public static string ExtensionIP {
            get {
                return ResourceManager.GetString("ExtensionIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите добавочный или IP-адрес.
        /// </summary>
        public static string ExtensionIPPlaceholder {
            get {
                return ResourceManager.GetString("ExtensionIPPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Добавочные.
        /// </summary>
        public static string Extensions {
            get {
                return ResourceManager.GetString("Extensions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Добавочные добавлены.
        /// </summary>
        public static string ExtensionsAdded {
            get {
                return ResourceManager.GetString("ExtensionsAdded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Добавочные/IP-адреса.
        /// </summary>
        public static string ExtensionsIP {
            get {
                return ResourceManager.GetString("ExtensionsIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип добавочного.
        /// </summary>
        public static string ExtensionType {
            get {
                return ResourceManager.GetString("ExtensionType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Внешние напрвления.
        /// </summary>
        public static string ExternalDirections {
            get {
                return ResourceManager.GetString("ExternalDirections", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to При определении экономии стоимости F11 считается вызовом на платном канале.
        /// </summary>
        public static string F11Advice {
            get {
                return ResourceManager.GetString("F11Advice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Множитель.
        /// </summary>
        public static string Factor {
            get {
                return ResourceManager.GetString("Factor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не удалось выполнить импорт с 3CX. Проверьте информацию в логами.
        /// </summary>
        public static string FaildImportFrom3CX {
            get {
                return ResourceManager.GetString("FaildImportFrom3CX", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ложное срабатывание.
        /// </summary>
        public static string FalseAlarm {
            get {
                return ResourceManager.GetString("FalseAlarm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Функции.
        /// </summary>
        public static string Features {
            get {
                return ResourceManager.GetString("Features", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Параметр  fetch intervals.
        /// </summary>
        public static string FetchInterval {
            get {
                return ResourceManager.GetString("FetchInterval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Параметры fetch-интервалов.
        /// </summary>
        public static string FetchOptions {
            get {
                return ResourceManager.GetString("FetchOptions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Поле &quot;{0}&quot; должно быть заполнено.
        /// </summary>
        public static string FieldEmptyMsg {
            get {
                return ResourceManager.GetString("FieldEmptyMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Поле &quot;{0}&quot; должно содержать числовое значение.
        /// </summary>
        public static string FieldIsNaNMsg {
            get {
                return ResourceManager.GetString("FieldIsNaNMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Маска в которую входит добавочный пользоваетля.
        /// </summary>
        public static string FieldMask {
            get {
                return ResourceManager.GetString("FieldMask", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите маску в которую входит добавочный пользователя.
        /// </summary>
        public static string FieldMaskPlaceholder {
            get {
                return ResourceManager.GetString("FieldMaskPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Настройка полей.
        /// </summary>
        public static string FieldsConfiguring {
            get {
                return ResourceManager.GetString("FieldsConfiguring", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат полей.
        /// </summary>
        public static string FieldsFormat {
            get {
                return ResourceManager.GetString("FieldsFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл.
        /// </summary>
        public static string File {
            get {
                return ResourceManager.GetString("File", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Папка с CDR файлами.
        /// </summary>
        public static string FileCDRFolder {
            get {
                return ResourceManager.GetString("FileCDRFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Дата файла.
        /// </summary>
        public static string FileDate {
            get {
                return ResourceManager.GetString("FileDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Расширение файла.
        /// </summary>
        public static string FileExtension {
            get {
                return ResourceManager.GetString("FileExtension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to csv, txt.
        /// </summary>
        public static string FileExtensionPlaceholder {
            get {
                return ResourceManager.GetString("FileExtensionPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Шаблон имени файла с CDR.
        /// </summary>
        public static string FileMask {
            get {
                return ResourceManager.GetString("FileMask", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пример:[yyyyMMdd]_CDR.csv.
        /// </summary>
        public static string FileMaskPlaceholder {
            get {
                return ResourceManager.GetString("FileMaskPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Название файла.
        /// </summary>
        public static string FileName {
            get {
                return ResourceManager.GetString("FileName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вы не выбрали файл для обработки. Пожалуйста, укажите файл из необработанных.
        /// </summary>
        public static string FileNoSelectAlert {
            get {
                return ResourceManager.GetString("FileNoSelectAlert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл обработан.
        /// </summary>
        public static string FileProcessd {
            get {
                return ResourceManager.GetString("FileProcessd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файлы.
        /// </summary>
        public static string Files {
            get {
                return ResourceManager.GetString("Files", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Размер файла.
        /// </summary>
        public static string FileSize {
            get {
                return ResourceManager.GetString("FileSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат файла.
        /// </summary>
        public static string FileType {
            get {
                return ResourceManager.GetString("FileType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат файла содержит список номеров телефонов  соответствующих организации, что позволит в отчетах формировать статистику по организации. В первой строке файла находятся названия полей: DN, вторая колонка-код страны, межгород, город, третья-описание номера.
        ///Пример файла:
        ///DN,Код страны,Межгород,Город,Описание
        ///Внимание! Разделитель только запятая.
        /// </summary>
        public static string FileTypeCsv {
            get {
                return ResourceManager.GetString("FileTypeCsv", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат файла содержит список префиксов определяющие групповые префиксы: Local, Междугородные, Международные. В первой строке файла находятся названия полей: DN, первая колонка- описание префикса, вторая- тип префикса.
        ///Пример файла:
        ///DN;Описание;Тип префикса
        ///52;МТС;МГ;
        ///Внимание! Разделитель только точка с запятой.
        /// </summary>
        public static string FileTypeText {
            get {
                return ResourceManager.GetString("FileTypeText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to После завершения вы уже не сможете управлять необработанными файлами. Вы действительно хотите продолжить?.
        /// </summary>
        public static string FileWillUpdated {
            get {
                return ResourceManager.GetString("FileWillUpdated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Учётные записи для объединения.
        /// </summary>
        public static string FileWithAccounts {
            get {
                return ResourceManager.GetString("FileWithAccounts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл содержит телефоны (1 колонка) пользователей и (начиная с 2 колонки) даты начала и конца поиска/замены телефонов. В первой строке файла должны находится даты.
        ///Пример файла:
        ///DN;2015/03/26;2015/09/26
        ///555222;;2195552
        ///555223;2195553
        ///555224;;2195554
        ///555225;2195555
        ///Указанные даты в формате YYYY/MM/DD.
        /// </summary>
        public static string FileWithBrokenDNs {
            get {
                return ResourceManager.GetString("FileWithBrokenDNs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to История изменений.
        /// </summary>
        public static string FileWithPayments {
            get {
                return ResourceManager.GetString("FileWithPayments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Фильтр.
        /// </summary>
        public static string Filter {
            get {
                return ResourceManager.GetString("Filter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Список фильтров.
        /// </summary>
        public static string FilterList {
            get {
                return ResourceManager.GetString("FilterList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя не может быть пустым.
        /// </summary>
        public static string FilterNameCannotBeEmpty {
            get {
                return ResourceManager.GetString("FilterNameCannotBeEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите имя фильтра.
        /// </summary>
        public static string FilterNamePlcaholder {
            get {
                return ResourceManager.GetString("FilterNamePlcaholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сохранить.
        /// </summary>
        public static string FilterSavedLabel {
            get {
                return ResourceManager.GetString("FilterSavedLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Найти.
        /// </summary>
        public static string Find {
            get {
                return ResourceManager.GetString("Find", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Найдены дубликаты.
        /// </summary>
        public static string FindDublicatesTitle {
            get {
                return ResourceManager.GetString("FindDublicatesTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Код предприятия.
        /// </summary>
        public static string FirmCode {
            get {
                return ResourceManager.GetString("FirmCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите код предприятия.
        /// </summary>
        public static string FirmCodePlaceholder {
            get {
                return ResourceManager.GetString("FirmCodePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя предприятия.
        /// </summary>
        public static string FirmName {
            get {
                return ResourceManager.GetString("FirmName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя.
        /// </summary>
        public static string FirstName {
            get {
                return ResourceManager.GetString("FirstName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Фиксированная плата за звонок (за вход в тариф).
        /// </summary>
        public static string FixedCost {
            get {
                return ResourceManager.GetString("FixedCost", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Фиксированная ставка создания вызова (за вход в тариф).
        /// </summary>
        public static string FixedRate {
            get {
                return ResourceManager.GetString("FixedRate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Этаж.
        /// </summary>
        public static string Floor {
            get {
                return ResourceManager.GetString("Floor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите этаж.
        /// </summary>
        public static string FloorPlaceholder {
            get {
                return ResourceManager.GetString("FloorPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Папка.
        /// </summary>
        public static string Folder {
            get {
                return ResourceManager.GetString("Folder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите существующую папку.
        /// </summary>
        public static string FolderPlacehodler {
            get {
                return ResourceManager.GetString("FolderPlacehodler", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Для звонков.
        /// </summary>
        public static string ForCalls {
            get {
                return ResourceManager.GetString("ForCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат.
        /// </summary>
        public static string Format {
            get {
                return ResourceManager.GetString("Format", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат DN при экспорте.
        /// </summary>
        public static string FormatDnTo_E164 {
            get {
                return ResourceManager.GetString("FormatDnTo_E164", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Формат поля.
        /// </summary>
        public static string FormatOfField {
            get {
                return ResourceManager.GetString("FormatOfField", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Действие не выполнено, так как данный вид отчетов в вашей версии Tariscope  не поддерживается. Обратитесь к вашему дилеру для увеличения возможностей.
        /// </summary>
        public static string FormatRecognizeMsg {
            get {
                return ResourceManager.GetString("FormatRecognizeMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сформированный отчет будет отправлен администратору Tariscope.
        /// </summary>
        public static string ForSendToAdminMsg {
            get {
                return ResourceManager.GetString("ForSendToAdminMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Для сервисов.
        /// </summary>
        public static string ForServices {
            get {
                return ResourceManager.GetString("ForServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Для трафика.
        /// </summary>
        public static string ForTraffic {
            get {
                return ResourceManager.GetString("ForTraffic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Обнаружено {0} объектов для {1} {2}.
        /// </summary>
        public static string FoundDuplicates {
            get {
                return ResourceManager.GetString("FoundDuplicates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tариф Пользователи-Номера проверяется на частоту вызовов и/или длительность вызовов на каждый номер. Частота измеряется количеством вызовов за сессию, длительность измеряется длительностью одного вызова.
        /// </summary>
        public static string FraudAdditionalSettingsAdvice {
            get {
                return ResourceManager.GetString("FraudAdditionalSettingsAdvice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вызовов за {0} мин.
        /// </summary>
        public static string FraudCountMsg {
            get {
                return ResourceManager.GetString("FraudCountMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Обнаружено мошенничество.
        /// </summary>
        public static string FraudDetected {
            get {
                return ResourceManager.GetString("FraudDetected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Обнаружение мошеннического поведения абонентов (контроль трафика).
        /// </summary>
        public static string FraudDetectionPart1 {
            get {
                return ResourceManager.GetString("FraudDetectionPart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Обнаружение мошеннического поведения абонентов (Время ответ-вызывающего).
        /// </summary>
        public static string FraudDetectionPart2 {
            get {
                return ResourceManager.GetString("FraudDetectionPart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вызов длился {0} мин.
        /// </summary>
        public static string FraudDurationMsg {
            get {
                return ResourceManager.GetString("FraudDurationMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Длительность (в минутах):{0}  было сделано {1} вызовов за {2} минут(у).
        /// </summary>
        public static string FraudMailBody {
            get {
                return ResourceManager.GetString("FraudMailBody", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Мошеннический вызов.
        /// </summary>
        public static string FraudulentCall {
            get {
                return ResourceManager.GetString("FraudulentCall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Свободные добавочные/IP-адреса.
        /// </summary>
        public static string FreeAxtensionsIP {
            get {
                return ResourceManager.GetString("FreeAxtensionsIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ФРИ изменяемый.
        /// </summary>
        public static string FreeChanging {
            get {
                return ResourceManager.GetString("FreeChanging", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to FREE с.
        /// </summary>
        public static string FreeFrom {
            get {
                return ResourceManager.GetString("FreeFrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to FREE по.
        /// </summary>
        public static string FreeTo {
            get {
                return ResourceManager.GetString("FreeTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пятница.
        /// </summary>
        public static string Friday {
            get {
                return ResourceManager.GetString("Friday", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to От.
        /// </summary>
        public static string From {
            get {
                return ResourceManager.GetString("From", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to От.
        /// </summary>
        public static string From2 {
            get {
                return ResourceManager.GetString("From2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to С абонента.
        /// </summary>
        public static string FromAbonent {
            get {
                return ResourceManager.GetString("FromAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Дата с.
        /// </summary>
        public static string FromDate {
            get {
                return ResourceManager.GetString("FromDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Телефонный префикс из.
        /// </summary>
        public static string FromPlaceholder {
            get {
                return ResourceManager.GetString("FromPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Телефон из.
        /// </summary>
        public static string FromTelephone {
            get {
                return ResourceManager.GetString("FromTelephone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to total от {0} до {1} вызовов.
        /// </summary>
        public static string FromTotal {
            get {
                return ResourceManager.GetString("FromTotal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to FTP-сервер.
        /// </summary>
        public static string FTPServer {
            get {
                return ResourceManager.GetString("FTPServer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Полное имя.
        /// </summary>
        public static string FullName {
            get {
                return ResourceManager.GetString("FullName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Шлюз.
        /// </summary>
        public static string Gateway {
            get {
                return ResourceManager.GetString("Gateway", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Шлюз(-ы), выбранного домена не поддерживают работу протокола соединения.
        /// </summary>
        public static string GatewaysDontSupport {
            get {
                return ResourceManager.GetString("GatewaysDontSupport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ГБ.
        /// </summary>
        public static string GB {
            get {
                return ResourceManager.GetString("GB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пол.
        /// </summary>
        public static string Gender {
            get {
                return ResourceManager.GetString("Gender", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Женский.
        /// </summary>
        public static string Gender_Female {
            get {
                return ResourceManager.GetString("Gender_Female", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Мужской.
        /// </summary>
        public static string Gender_Male {
            get {
                return ResourceManager.GetString("Gender_Male", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Другой.
        /// </summary>
        public static string Gender_Other {
            get {
                return ResourceManager.GetString("Gender_Other", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Неизвестно.
        /// </summary>
        public static string Gender_Unknown {
            get {
                return ResourceManager.GetString("Gender_Unknown", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Основное.
        /// </summary>
        public static string General {
            get {
                return ResourceManager.GetString("General", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Общая статистика по вызовам.
        /// </summary>
        public static string GeneralCallsStatistic {
            get {
                return ResourceManager.GetString("GeneralCallsStatistic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Главное меню.
        /// </summary>
        public static string GeneralMenuItem {
            get {
                return ResourceManager.GetString("GeneralMenuItem", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отчеты.
        /// </summary>
        public static string GeneralReports {
            get {
                return ResourceManager.GetString("GeneralReports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Основные.
        /// </summary>
        public static string GeneralRequirements {
            get {
                return ResourceManager.GetString("GeneralRequirements", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Оформлен отчет за выбранный департамент.
        /// </summary>
        public static string GenerateForDepartment {
            get {
                return ResourceManager.GetString("GenerateForDepartment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать отчет.
        /// </summary>
        public static string GenerateForSelected {
            get {
                return ResourceManager.GetString("GenerateForSelected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сгенерировать новый.
        /// </summary>
        public static string GenerateNew {
            get {
                return ResourceManager.GetString("GenerateNew", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сгенерировать новый пароль и отправить на почту.
        /// </summary>
        public static string GeneratePasswordAndSend {
            get {
                return ResourceManager.GetString("GeneratePasswordAndSend", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Бесплатный отчет был сгенерирован и отправлен на указанный адрес электронной почты.
        /// </summary>
        public static string GeneratingReportsMessage {
            get {
                return ResourceManager.GetString("GeneratingReportsMessage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Генерация отчетов может занять несколько минут. После завершения операции на указанный адрес электронной почты будут отправлены отчеты. Продолжить генерацию отчетов?.
        /// </summary>
        public static string GeneratingReportsMessage2 {
            get {
                return ResourceManager.GetString("GeneratingReportsMessage2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Получить курсы валюты.
        /// </summary>
        public static string GetCurrencyRates {
            get {
                return ResourceManager.GetString("GetCurrencyRates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to GET метод.
        /// </summary>
        public static string GETMethod {
            get {
                return ResourceManager.GetString("GETMethod", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Получить с главного сервера Rates.
        /// </summary>
        public static string GetRates {
            get {
                return ResourceManager.GetString("GetRates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Получить Налоги.
        /// </summary>
        public static string GetTaxes {
            get {
                return ResourceManager.GetString("GetTaxes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Глобальные настройки.
        /// </summary>
        public static string GlobalSettings {
            get {
                return ResourceManager.GetString("GlobalSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Полноэкранный режим.
        /// </summary>
        public static string GoFullScreen {
            get {
                return ResourceManager.GetString("GoFullScreen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Обычный режим экрана.
        /// </summary>
        public static string GoToNormalScreen {
            get {
                return ResourceManager.GetString("GoToNormalScreen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Перейти в начало страницы.
        /// </summary>
        public static string GoTop {
            get {
                return ResourceManager.GetString("GoTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Группа.
        /// </summary>
        public static string Group {
            get {
                return ResourceManager.GetString("Group", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Звонки группы.
        /// </summary>
        public static string GroupCalls {
            get {
                return ResourceManager.GetString("GroupCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Группа для импорта CDR.
        /// </summary>
        public static string GroupForImport {
            get {
                return ResourceManager.GetString("GroupForImport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Начальник.
        /// </summary>
        public static string GroupHead {
            get {
                return ResourceManager.GetString("GroupHead", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Выбор начальника группы.
        /// </summary>
        public static string GroupHeads {
            get {
                return ResourceManager.GetString("GroupHeads", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите начальника группы.
        /// </summary>
        public static string GroupHeadsPlaceholder {
            get {
                return ResourceManager.GetString("GroupHeadsPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Исходные данные.
        /// </summary>
        public static string GroupingWizard_Step1 {
            get {
                return ResourceManager.GetString("GroupingWizard_Step1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Исходные данные не найдены.
        /// </summary>
        public static string GroupingWizard_Step1Alert {
            get {
                return ResourceManager.GetString("GroupingWizard_Step1Alert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Исходные данные для группировки.
        /// </summary>
        public static string GroupingWizard_Step1Desc {
            get {
                return ResourceManager.GetString("GroupingWizard_Step1Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Учетные записи.
        /// </summary>
        public static string GroupingWizard_Step2 {
            get {
                return ResourceManager.GetString("GroupingWizard_Step2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Выбор свободных учетных записей для группировки.
        /// </summary>
        public static string GroupingWizard_Step2Desc {
            get {
                return ResourceManager.GetString("GroupingWizard_Step2Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Поиск по типам.
        /// </summary>
        public static string GroupingWizard_Step3 {
            get {
                return ResourceManager.GetString("GroupingWizard_Step3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Завершить процедуру создания и переместиться в группу объедения для дальнейшей настройки.
        /// </summary>
        public static string GroupingWizard_Step3Desc {
            get {
                return ResourceManager.GetString("GroupingWizard_Step3Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт телефонных префиксов.
        /// </summary>
        public static string GroupingWizard_Step4 {
            get {
                return ResourceManager.GetString("GroupingWizard_Step4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт префиксов для междугородних переговоров с файла или без него.
        /// </summary>
        public static string GroupingWizard_Step4Desc {
            get {
                return ResourceManager.GetString("GroupingWizard_Step4Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вы действительно хотите перейти в группу объединения?.
        /// </summary>
        public static string GroupingWizard_Step5Desc {
            get {
                return ResourceManager.GetString("GroupingWizard_Step5Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cписок пуст или в нём нет групп.
        /// </summary>
        public static string Groupsonly {
            get {
                return ResourceManager.GetString("Groupsonly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Изменить состояние группы.
        /// </summary>
        public static string GroupStateChanged {
            get {
                return ResourceManager.GetString("GroupStateChanged", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип группы.
        /// </summary>
        public static string GroupType {
            get {
                return ResourceManager.GetString("GroupType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сторожевые сервисы, такие как Прогноз трафика, выявление мошенничества или слепые зоны. Раздел для расширенного контроля за компаний.
        /// </summary>
        public static string GuardianSvcDescription {
            get {
                return ResourceManager.GetString("GuardianSvcDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сторожевые сервисы.
        /// </summary>
        public static string GuardianSvcName {
            get {
                return ResourceManager.GetString("GuardianSvcName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to С новым годом!.
        /// </summary>
        public static string HappyNewYear {
            get {
                return ResourceManager.GetString("HappyNewYear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Доступ к AI.
        /// </summary>
        public static string HaveAccessToAI {
            get {
                return ResourceManager.GetString("HaveAccessToAI", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Разрешить использование дашбордов.
        /// </summary>
        public static string HaveAccessToDashBoards {
            get {
                return ResourceManager.GetString("HaveAccessToDashBoards", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Доступ к наблюдателям.
        /// </summary>
        public static string HaveAccessToObservers {
            get {
                return ResourceManager.GetString("HaveAccessToObservers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Доступ к отчетам.
        /// </summary>
        public static string HaveAccessToReports {
            get {
                return ResourceManager.GetString("HaveAccessToReports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ЖТ.
        /// </summary>
        public static string HDD {
            get {
                return ResourceManager.GetString("HDD", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Метка слева.
        /// </summary>
        public static string HeadrLeft {
            get {
                return ResourceManager.GetString("HeadrLeft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Метка сверху.
        /// </summary>
        public static string HeadrTop {
            get {
                return ResourceManager.GetString("HeadrTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Скрыть.
        /// </summary>
        public static string hide {
            get {
                return ResourceManager.GetString("hide", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to История индивидуальных цен.
        /// </summary>
        public static string HistoryIndividualCost {
            get {
                return ResourceManager.GetString("HistoryIndividualCost", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Источник праздников.
        /// </summary>
        public static string HolidaysSource {
            get {
                return ResourceManager.GetString("HolidaysSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Главная.
        /// </summary>
        public static string Home {
            get {
                return ResourceManager.GetString("Home", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Хост.
        /// </summary>
        public static string Host {
            get {
                return ResourceManager.GetString("Host", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Система отелей.
        /// </summary>
        public static string HotelSystem {
            get {
                return ResourceManager.GetString("HotelSystem", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Часов{0}-.
        /// </summary>
        public static string Hour2 {
            get {
                return ResourceManager.GetString("Hour2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 12 часов.
        /// </summary>
        public static string Hours12 {
            get {
                return ResourceManager.GetString("Hours12", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0} часа.
        /// </summary>
        public static string Hours2 {
            get {
                return ResourceManager.GetString("Hours2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 24 часа.
        /// </summary>
        public static string Hours24 {
            get {
                return ResourceManager.GetString("Hours24", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 3 часа.
        /// </summary>
        public static string Hours3 {
            get {
                return ResourceManager.GetString("Hours3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Часов осталось.
        /// </summary>
        public static string HoursLeft {
            get {
                return ResourceManager.GetString("HoursLeft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Дом.
        /// </summary>
        public static string House {
            get {
                return ResourceManager.GetString("House", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите дом.
        /// </summary>
        public static string HousePlaceholder {
            get {
                return ResourceManager.GetString("HousePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Варианты отображения.
        /// </summary>
        public static string HowtoShow {
            get {
                return ResourceManager.GetString("HowtoShow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to У вас уже есть учетная запись? Войдите.
        /// </summary>
        public static string IAlreadyHaveAccount {
            get {
                return ResourceManager.GetString("IAlreadyHaveAccount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Стоимость единицы выставления.
        /// </summary>
        public static string IC_MONEY {
            get {
                return ResourceManager.GetString("IC_MONEY", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID.
        /// </summary>
        public static string ID {
            get {
                return ResourceManager.GetString("ID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Идентификация.
        /// </summary>
        public static string Identification {
            get {
                return ResourceManager.GetString("Identification", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя ID поля CDR.
        /// </summary>
        public static string IdFiledName {
            get {
                return ResourceManager.GetString("IdFiledName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите ID поля CDR.
        /// </summary>
        public static string IdFiledNamePlaceholder {
            get {
                return ResourceManager.GetString("IdFiledNamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип ID поля.
        /// </summary>
        public static string IdFiledType {
            get {
                return ResourceManager.GetString("IdFiledType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID порта (IDHardware).
        /// </summary>
        public static string IDHardware {
            get {
                return ResourceManager.GetString("IDHardware", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Укажите IDHardware.
        /// </summary>
        public static string IDHardwarePlaceholder {
            get {
                return ResourceManager.GetString("IDHardwarePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не учитывать вызовы с F121.
        /// </summary>
        public static string IgnoreCallsWithF121 {
            get {
                return ResourceManager.GetString("IgnoreCallsWithF121", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не учитывать звонки с F60.
        /// </summary>
        public static string IgnoreCallsWithF60 {
            get {
                return ResourceManager.GetString("IgnoreCallsWithF60", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Исключить звонки со временем ответа &lt; 64.
        /// </summary>
        public static string Ignoreunanswered {
            get {
                return ResourceManager.GetString("Ignoreunanswered", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт.
        /// </summary>
        public static string Import {
            get {
                return ResourceManager.GetString("Import", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вы завершили настройку параметров найденных объектов Пользователя (Отделу). Нажмите кнопку &quot;{0}&quot;.
        /// </summary>
        public static string ImportBrokenDNsCompleteStepDesc {
            get {
                return ResourceManager.GetString("ImportBrokenDNsCompleteStepDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импортировать.
        /// </summary>
        public static string ImportButton {
            get {
                return ResourceManager.GetString("ImportButton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт CDR.
        /// </summary>
        public static string ImportCalls {
            get {
                return ResourceManager.GetString("ImportCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт завершен.
        /// </summary>
        public static string Importcompleted {
            get {
                return ResourceManager.GetString("Importcompleted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импортированно.
        /// </summary>
        public static string Imported {
            get {
                return ResourceManager.GetString("Imported", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импортированные элементы добавлены.
        /// </summary>
        public static string ImportElementsAdded {
            get {
                return ResourceManager.GetString("ImportElementsAdded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Возникла ошибка. Пожалуйста, обратитесь к администратору для получения более подробной информации.
        /// </summary>
        public static string ImportErrorMessage {
            get {
                return ResourceManager.GetString("ImportErrorMessage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тип.
        /// </summary>
        public static string ImportFileType {
            get {
                return ResourceManager.GetString("ImportFileType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт из файла.
        /// </summary>
        public static string ImportFromFile {
            get {
                return ResourceManager.GetString("ImportFromFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Импорт телефонных префиксы может занять продолжительное время. Действительно хотите продолжить?.
        /// </summary>
        public static string ImportingCodes {
            get {
                return ResourceManager.GetString("ImportingCodes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вы действительно хотите начать импорт нужных вам профилей из TM20?.
        /// </summary>
        public static string ImportObserverProfileMsg {
            get {
                return ResourceManager.GetString("ImportObserverProfileMsg", resourceCulture);
            }
        }
    }
}
