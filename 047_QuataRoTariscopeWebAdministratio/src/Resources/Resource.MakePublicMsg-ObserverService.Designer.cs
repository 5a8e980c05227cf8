namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {
        
        /// <summary>
        ///   Looks up a localized string similar to Сделать общедоступным.
        /// </summary>
        public static string MakePublicMsg {
            get {
                return ResourceManager.GetString("MakePublicMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вход вручную.
        /// </summary>
        public static string ManualInput {
            get {
                return ResourceManager.GetString("ManualInput", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вручную в очереди.
        /// </summary>
        public static string ManuallyQueued {
            get {
                return ResourceManager.GetString("ManuallyQueued", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вручную приостановлен.
        /// </summary>
        public static string ManuallyStopped {
            get {
                return ResourceManager.GetString("ManuallyStopped", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Снизу.
        /// </summary>
        public static string MarginBottom {
            get {
                return ResourceManager.GetString("MarginBottom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Снизу в мм.
        /// </summary>
        public static string MarginBottomPlaceholder {
            get {
                return ResourceManager.GetString("MarginBottomPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Слева.
        /// </summary>
        public static string MarginLeft {
            get {
                return ResourceManager.GetString("MarginLeft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Слева в мм.
        /// </summary>
        public static string MarginLeftPlaceholder {
            get {
                return ResourceManager.GetString("MarginLeftPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Справа.
        /// </summary>
        public static string MarginRight {
            get {
                return ResourceManager.GetString("MarginRight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Справа в мм.
        /// </summary>
        public static string MarginRightPlaceholder {
            get {
                return ResourceManager.GetString("MarginRightPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сверху.
        /// </summary>
        public static string MarginTop {
            get {
                return ResourceManager.GetString("MarginTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сверху в мм.
        /// </summary>
        public static string MarginTopPlaceholder {
            get {
                return ResourceManager.GetString("MarginTopPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Макс. число активных вызовов.
        /// </summary>
        public static string MaxActiveCalls {
            get {
                return ResourceManager.GetString("MaxActiveCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Макс. сумма.
        /// </summary>
        public static string MaxAmount {
            get {
                return ResourceManager.GetString("MaxAmount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Максимальное отклонение.
        /// </summary>
        public static string MaxDeviation {
            get {
                return ResourceManager.GetString("MaxDeviation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Макс. размер лога(байт).
        /// </summary>
        public static string MaxLogSize {
            get {
                return ResourceManager.GetString("MaxLogSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Размер до 1000 в мегабайтах.
        /// </summary>
        public static string MaxLogSizePlaceholder {
            get {
                return ResourceManager.GetString("MaxLogSizePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Макс. № экранированных групп. Абонентов.
        /// </summary>
        public static string MaxNumGroups {
            get {
                return ResourceManager.GetString("MaxNumGroups", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Число от 2-8.
        /// </summary>
        public static string MaxNumGroupsPlaceholder {
            get {
                return ResourceManager.GetString("MaxNumGroupsPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Макс. цена.
        /// </summary>
        public static string MaxPrice {
            get {
                return ResourceManager.GetString("MaxPrice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Меню.
        /// </summary>
        public static string Menu {
            get {
                return ResourceManager.GetString("Menu", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сообщение.
        /// </summary>
        public static string Message {
            get {
                return ResourceManager.GetString("Message", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Alert.
        /// </summary>
        public static string MessageAlert {
            get {
                return ResourceManager.GetString("MessageAlert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Числовое всплывающее значение.
        /// </summary>
        public static string MessageCount {
            get {
                return ResourceManager.GetString("MessageCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Электронный адрес по умолчанию.
        /// </summary>
        public static string MessageDefAddress {
            get {
                return ResourceManager.GetString("MessageDefAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to E-mail.
        /// </summary>
        public static string MessageDefAddressPlaceholder {
            get {
                return ResourceManager.GetString("MessageDefAddressPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сообщения.
        /// </summary>
        public static string Messages {
            get {
                return ResourceManager.GetString("Messages", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Тема.
        /// </summary>
        public static string MessageSubject {
            get {
                return ResourceManager.GetString("MessageSubject", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ваша тема сообщения.
        /// </summary>
        public static string MessageSubjectPlaceholder {
            get {
                return ResourceManager.GetString("MessageSubjectPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Шаблон.
        /// </summary>
        public static string MessageTemplate {
            get {
                return ResourceManager.GetString("MessageTemplate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ваше сообщение для шаблона. ++++++++++++++++++++++++&lt;br/&gt;+ Управление начислениями +&lt;br/&gt;++++++++++++++++++++++++.
        /// </summary>
        public static string MessageTemplatePlaceholder {
            get {
                return ResourceManager.GetString("MessageTemplatePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Заголовок.
        /// </summary>
        public static string MessageTitle {
            get {
                return ResourceManager.GetString("MessageTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Методы API с отсутствующими возможностями:.
        /// </summary>
        public static string MethodNoRightsDescription {
            get {
                return ResourceManager.GetString("MethodNoRightsDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Методы API с имеющимися возможностями:.
        /// </summary>
        public static string MethodRights {
            get {
                return ResourceManager.GetString("MethodRights", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Методы, соответствующие таблице прав доступа.
        /// </summary>
        public static string MethodRightsDescription {
            get {
                return ResourceManager.GetString("MethodRightsDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Мин.
        /// </summary>
        public static string Min {
            get {
                return ResourceManager.GetString("Min", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Мин. отклонение.
        /// </summary>
        public static string MinDeviation {
            get {
                return ResourceManager.GetString("MinDeviation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Минимизиовать время блокирования файла.
        /// </summary>
        public static string MinimizeFileLockTime {
            get {
                return ResourceManager.GetString("MinimizeFileLockTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Минимальный обьем RAM (MB).
        /// </summary>
        public static string MinimumRAM {
            get {
                return ResourceManager.GetString("MinimumRAM", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ММин. интервал операций с локальным диском.
        /// </summary>
        public static string MinOperationInterval {
            get {
                return ResourceManager.GetString("MinOperationInterval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to минуты.
        /// </summary>
        public static string Minute2 {
            get {
                return ResourceManager.GetString("Minute2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to  минуты.
        /// </summary>
        public static string Minutes2 {
            get {
                return ResourceManager.GetString("Minutes2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пропущено.
        /// </summary>
        public static string Missed {
            get {
                return ResourceManager.GetString("Missed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Мобильный.
        /// </summary>
        public static string MobilePhone {
            get {
                return ResourceManager.GetString("MobilePhone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Понедельник.
        /// </summary>
        public static string Monday {
            get {
                return ResourceManager.GetString("Monday", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сумма.
        /// </summary>
        public static string Money {
            get {
                return ResourceManager.GetString("Money", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Месяц.
        /// </summary>
        public static string Month {
            get {
                return ResourceManager.GetString("Month", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Месяц.
        /// </summary>
        public static string Month_1 {
            get {
                return ResourceManager.GetString("Month_1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Месяца.
        /// </summary>
        public static string Month_6 {
            get {
                return ResourceManager.GetString("Month_6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to месяц.
        /// </summary>
        public static string Month2 {
            get {
                return ResourceManager.GetString("Month2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to + Месячное действие будет выполняться для всех абонентов +&lt;br/&gt; + начисления которых находятся в открытом месячном периоде.+&lt;br/&gt; + Если начисления абонентов уже находятся в закрытом месячном периоде,+&lt;br/&gt; + именения будут внесены за тот месяц, который был удален, то есть,+&lt;br/&gt; + текущий ещё невведенный в действие месяц остается без изменений.+&lt;br/&gt; + Только для администратора.
        /// </summary>
        public static string MonthActionAdminMsg {
            get {
                return ResourceManager.GetString("MonthActionAdminMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to + Месячное действие будет выполняться для абонентов,+&lt;br/&gt; + начисления которых находятся в Незакрытом месячном периоде.+&lt;br/&gt; + Если начисления абонентов уже находятся в закрытом месячном периоде,+&lt;br/&gt; + изменения будут внесены за тот месяц, который был удален, то есть,+&lt;br/&gt; + текущий ещё невведенный в действие месяц остается без изменений.
        /// </summary>
        public static string MonthActionNonAdminMsg {
            get {
                return ResourceManager.GetString("MonthActionNonAdminMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Месяцные начисления.
        /// </summary>
        public static string MonthCahrges {
            get {
                return ResourceManager.GetString("MonthCahrges", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Месячные начисления.
        /// </summary>
        public static string MonthCharges {
            get {
                return ResourceManager.GetString("MonthCharges", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Удалён.
        /// </summary>
        public static string MonthCleaned {
            get {
                return ResourceManager.GetString("MonthCleaned", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Подробности за месяц.
        /// </summary>
        public static string MonthDetails {
            get {
                return ResourceManager.GetString("MonthDetails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Подробности.
        /// </summary>
        public static string MonthDetailsTitle {
            get {
                return ResourceManager.GetString("MonthDetailsTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ежемесячная оптимизация базы данных.
        /// </summary>
        public static string MonthlyDatabaseOpty {
            get {
                return ResourceManager.GetString("MonthlyDatabaseOpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Выплата за месяц.
        /// </summary>
        public static string MonthPay {
            get {
                return ResourceManager.GetString("MonthPay", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to И платежи.
        /// </summary>
        public static string MonthPayments {
            get {
                return ResourceManager.GetString("MonthPayments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Перерасчитан.
        /// </summary>
        public static string MonthRecalculated {
            get {
                return ResourceManager.GetString("MonthRecalculated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сводка за месяц.
        /// </summary>
        public static string MonthSummaryCharges {
            get {
                return ResourceManager.GetString("MonthSummaryCharges", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сводка.
        /// </summary>
        public static string MonthSummaryChargesTitle {
            get {
                return ResourceManager.GetString("MonthSummaryChargesTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Что-то не так!.
        /// </summary>
        public static string MoreMethods {
            get {
                return ResourceManager.GetString("MoreMethods", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Методы API доступные  и  не доступные для вашей роли.
        /// </summary>
        public static string MoreMethodsDescription {
            get {
                return ResourceManager.GetString("MoreMethodsDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Внимание! Данное действие создаст новую папку и перенесет базу данных совместно с объектами таблиц. Это действие может занять определенное время.. Продолжить?.
        /// </summary>
        public static string MoveDatabaseAlert {
            get {
                return ResourceManager.GetString("MoveDatabaseAlert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Перенести базу данных.
        /// </summary>
        public static string MoveDatabaseBtn {
            get {
                return ResourceManager.GetString("MoveDatabaseBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файлы.
        /// </summary>
        public static string MoveDatabaseDBFiles {
            get {
                return ResourceManager.GetString("MoveDatabaseDBFiles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя базы.
        /// </summary>
        public static string MoveDatabaseDBName {
            get {
                return ResourceManager.GetString("MoveDatabaseDBName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tariscope2.
        /// </summary>
        public static string MoveDatabaseDBNamePlaceholder {
            get {
                return ResourceManager.GetString("MoveDatabaseDBNamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Папка для переноса.
        /// </summary>
        public static string MoveDatabaseDirectory {
            get {
                return ResourceManager.GetString("MoveDatabaseDirectory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Папка не выбрана.
        /// </summary>
        public static string MoveDatabaseDirectoryEmptyMsg {
            get {
                return ResourceManager.GetString("MoveDatabaseDirectoryEmptyMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to C:\Program Files\Microsoft SQL Server\MSSQL15.SQLEXPRESS\MSSQL\DATA\.
        /// </summary>
        public static string MoveDatabaseDirectoryPlaceholder {
            get {
                return ResourceManager.GetString("MoveDatabaseDirectoryPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл  {0}  не может быть перемещен..
        /// </summary>
        public static string MoveDatabaseError {
            get {
                return ResourceManager.GetString("MoveDatabaseError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл {0} не может быть перемещен! Недопустимый путь к файлу: {1}..
        /// </summary>
        public static string MoveDatabaseErrorPath {
            get {
                return ResourceManager.GetString("MoveDatabaseErrorPath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Возникла непредвиденная ошибка при переносе базы данны. Проверьте журнал ошибок и/или обратитесь к администратору базы данных..
        /// </summary>
        public static string MoveDatabaseFail {
            get {
                return ResourceManager.GetString("MoveDatabaseFail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to База успешно перемещена!.
        /// </summary>
        public static string MoveDatabaseSuccess {
            get {
                return ResourceManager.GetString("MoveDatabaseSuccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Перенос базы данных.
        /// </summary>
        public static string MovingTitle {
            get {
                return ResourceManager.GetString("MovingTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не было внесено никаких изменений.
        /// </summary>
        public static string MultipleEditNoChange {
            get {
                return ResourceManager.GetString("MultipleEditNoChange", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Несколько выбранных.
        /// </summary>
        public static string Multiselect {
            get {
                return ResourceManager.GetString("Multiselect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to МНОГОСТРОЧНЫЙ ВЫБОР.
        /// </summary>
        public static string MultyLineChoise {
            get {
                return ResourceManager.GetString("MultyLineChoise", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Должен быть выбран элемент Tariscope.
        /// </summary>
        public static string MustSelectNode {
            get {
                return ResourceManager.GetString("MustSelectNode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Необходимо выбрать провайдер сервера.
        /// </summary>
        public static string MustSelectProvider {
            get {
                return ResourceManager.GetString("MustSelectProvider", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Мои звонки.
        /// </summary>
        public static string MyCalls {
            get {
                return ResourceManager.GetString("MyCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сервер MySql.
        /// </summary>
        public static string MySQLServer {
            get {
                return ResourceManager.GetString("MySQLServer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя.
        /// </summary>
        public static string Name {
            get {
                return ResourceManager.GetString("Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to УЖЕ СУЩЕСТВУЕТ.
        /// </summary>
        public static string NameExists {
            get {
                return ResourceManager.GetString("NameExists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Введите название.
        /// </summary>
        public static string NamePlaceholder {
            get {
                return ResourceManager.GetString("NamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Национальный код.
        /// </summary>
        public static string NatinalCode {
            get {
                return ResourceManager.GetString("NatinalCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to _ _ _ количество цифр.
        /// </summary>
        public static string NatinalCodePlcaholder {
            get {
                return ResourceManager.GetString("NatinalCodePlcaholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Физическое лицо.
        /// </summary>
        public static string NaturalPerson {
            get {
                return ResourceManager.GetString("NaturalPerson", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to НБУ.
        /// </summary>
        public static string NBU {
            get {
                return ResourceManager.GetString("NBU", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Сетевая биллинговая утилита.
        /// </summary>
        public static string NBUDesc {
            get {
                return ResourceManager.GetString("NBUDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Для использования класса ограничения, должна быть настроена категория.
        /// </summary>
        public static string NecessaryCategoriesForRestrictionClass {
            get {
                return ResourceManager.GetString("NecessaryCategoriesForRestrictionClass", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нужен тестовый файл!.
        /// </summary>
        public static string NeedTestFile {
            get {
                return ResourceManager.GetString("NeedTestFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нетфлоу.
        /// </summary>
        public static string Netflow {
            get {
                return ResourceManager.GetString("Netflow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать пользователя для API.
        /// </summary>
        public static string NewAPIUser {
            get {
                return ResourceManager.GetString("NewAPIUser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новая страница входа в систему.
        /// </summary>
        public static string NewAutoServiceInfo {
            get {
                return ResourceManager.GetString("NewAutoServiceInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать допполнительный ID.
        /// </summary>
        public static string NewAuxID {
            get {
                return ResourceManager.GetString("NewAuxID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вызвонить.
        /// </summary>
        public static string NewCall {
            get {
                return ResourceManager.GetString("NewCall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать категорию.
        /// </summary>
        public static string NewCategory {
            get {
                return ResourceManager.GetString("NewCategory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Контакт.
        /// </summary>
        public static string NewContact {
            get {
                return ResourceManager.GetString("NewContact", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать отдел.
        /// </summary>
        public static string NewDepartmnet {
            get {
                return ResourceManager.GetString("NewDepartmnet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to SIP номера.
        /// </summary>
        public static string NewDNPlane {
            get {
                return ResourceManager.GetString("NewDNPlane", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать тип документа.
        /// </summary>
        public static string NewDocType {
            get {
                return ResourceManager.GetString("NewDocType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать внутренний номер.
        /// </summary>
        public static string NewExtension {
            get {
                return ResourceManager.GetString("NewExtension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новый файл каждые:.
        /// </summary>
        public static string NewFileEvery {
            get {
                return ResourceManager.GetString("NewFileEvery", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to каждый день.
        /// </summary>
        public static string NewFileEvery_Day {
            get {
                return ResourceManager.GetString("NewFileEvery_Day", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to час.
        /// </summary>
        public static string NewFileEvery_Hour {
            get {
                return ResourceManager.GetString("NewFileEvery_Hour", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to месяц.
        /// </summary>
        public static string NewFileEvery_Month {
            get {
                return ResourceManager.GetString("NewFileEvery_Month", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to новый файл.
        /// </summary>
        public static string NewFileEvery_Single {
            get {
                return ResourceManager.GetString("NewFileEvery_Single", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новая интеграция.
        /// </summary>
        public static string NewIntegration {
            get {
                return ResourceManager.GetString("NewIntegration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новая интеграция была сохранена.
        /// </summary>
        public static string NewIntegrationMsgLine1 {
            get {
                return ResourceManager.GetString("NewIntegrationMsgLine1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Проверьте настройки доступа и прав.
        /// </summary>
        public static string NewIntegrationMsgLine2 {
            get {
                return ResourceManager.GetString("NewIntegrationMsgLine2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новая Интеграция.
        /// </summary>
        public static string NewIntegrationTitle {
            get {
                return ResourceManager.GetString("NewIntegrationTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать проблему.
        /// </summary>
        public static string NewIssue {
            get {
                return ResourceManager.GetString("NewIssue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать линкед копию.
        /// </summary>
        public static string NewLinkedCopy {
            get {
                return ResourceManager.GetString("NewLinkedCopy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новое отображаемое имя.
        /// </summary>
        public static string NewName {
            get {
                return ResourceManager.GetString("NewName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новый наблюдатель.
        /// </summary>
        public static string NewObserver {
            get {
                return ResourceManager.GetString("NewObserver", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Изменить код родительского элемента.
        /// </summary>
        public static string NewParentCode {
            get {
                return ResourceManager.GetString("NewParentCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Код родительского элемента пуст.
        /// </summary>
        public static string NewParentCodeEmpty {
            get {
                return ResourceManager.GetString("NewParentCodeEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новый код родительского элемента.
        /// </summary>
        public static string NewParentCodePlaceholder {
            get {
                return ResourceManager.GetString("NewParentCodePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новый пароль.
        /// </summary>
        public static string NewPassword {
            get {
                return ResourceManager.GetString("NewPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пароль.
        /// </summary>
        public static string NewPasswordPlaceholder {
            get {
                return ResourceManager.GetString("NewPasswordPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать PBX.
        /// </summary>
        public static string NewPBX {
            get {
                return ResourceManager.GetString("NewPBX", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New Tariscope.
        /// </summary>
        public static string NewPbxNodeName {
            get {
                return ResourceManager.GetString("NewPbxNodeName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новый персональный.
        /// </summary>
        public static string NewPersonalCost {
            get {
                return ResourceManager.GetString("NewPersonalCost", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Код телефона.
        /// </summary>
        public static string NewPhoneCode {
            get {
                return ResourceManager.GetString("NewPhoneCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать тарифный план.
        /// </summary>
        public static string NewRatePlan {
            get {
                return ResourceManager.GetString("NewRatePlan", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать тариф.
        /// </summary>
        public static string NewRateService {
            get {
                return ResourceManager.GetString("NewRateService", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создание отчета.
        /// </summary>
        public static string NewReport {
            get {
                return ResourceManager.GetString("NewReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать класс ограничения.
        /// </summary>
        public static string NewRestriction {
            get {
                return ResourceManager.GetString("NewRestriction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать нового абонента.
        /// </summary>
        public static string NewSubscriber {
            get {
                return ResourceManager.GetString("NewSubscriber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новая версия программы доступна.
        /// </summary>
        public static string NewVersion {
            get {
                return ResourceManager.GetString("NewVersion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Новый виджет.
        /// </summary>
        public static string NewWidgetTitle {
            get {
                return ResourceManager.GetString("NewWidgetTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Создать рабочий заказ.
        /// </summary>
        public static string NewWorkOrder {
            get {
                return ResourceManager.GetString("NewWorkOrder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Следующий.
        /// </summary>
        public static string NextButton {
            get {
                return ResourceManager.GetString("NextButton", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to На день.
        /// </summary>
        public static string NextDay {
            get {
                return ResourceManager.GetString("NextDay", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to След. обслуживание.
        /// </summary>
        public static string NextMaintanance {
            get {
                return ResourceManager.GetString("NextMaintanance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to На месяц.
        /// </summary>
        public static string NextMonth {
            get {
                return ResourceManager.GetString("NextMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to На неделю.
        /// </summary>
        public static string NextWeek {
            get {
                return ResourceManager.GetString("NextWeek", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет.
        /// </summary>
        public static string No {
            get {
                return ResourceManager.GetString("No", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет подключения.
        /// </summary>
        public static string NoAction {
            get {
                return ResourceManager.GetString("NoAction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет звонков.
        /// </summary>
        public static string NoCalls {
            get {
                return ResourceManager.GetString("NoCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ничего не выбрано.
        /// </summary>
        public static string Nocontrol {
            get {
                return ResourceManager.GetString("Nocontrol", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Без данных.
        /// </summary>
        public static string NoData {
            get {
                return ResourceManager.GetString("NoData", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Узел.
        /// </summary>
        public static string Node {
            get {
                return ResourceManager.GetString("Node", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to СПИСОК АТС СВЯЗАННЫХ НА УКАЗАННОМ УЗЛЕ.
        /// </summary>
        public static string NodeEquipment {
            get {
                return ResourceManager.GetString("NodeEquipment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID УЗЛА.
        /// </summary>
        public static string NodeID {
            get {
                return ResourceManager.GetString("NodeID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID узла.
        /// </summary>
        public static string NodeIDFind {
            get {
                return ResourceManager.GetString("NodeIDFind", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ID Tariscope.
        /// </summary>
        public static string NodeIDPlaceholder {
            get {
                return ResourceManager.GetString("NodeIDPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Управление Tariscope.
        /// </summary>
        public static string NodeManagement {
            get {
                return ResourceManager.GetString("NodeManagement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя.
        /// </summary>
        public static string NodeName {
            get {
                return ResourceManager.GetString("NodeName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Имя Tariscope.
        /// </summary>
        public static string NodeNamePlaceholder {
            get {
                return ResourceManager.GetString("NodeNamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Без описания.
        /// </summary>
        public static string NoDescription {
            get {
                return ResourceManager.GetString("NoDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tariscope и PBXs.
        /// </summary>
        public static string NodesPBXs {
            get {
                return ResourceManager.GetString("NodesPBXs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отсутствует обязательное поле.
        /// </summary>
        public static string NoEmailField {
            get {
                return ResourceManager.GetString("NoEmailField", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Этот сотрудник не назначен ни одному обслуживанию.
        /// </summary>
        public static string NoEmployeeMsg {
            get {
                return ResourceManager.GetString("NoEmployeeMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Время завершения подсчёта пока не определено.
        /// </summary>
        public static string NoEndCommentary {
            get {
                return ResourceManager.GetString("NoEndCommentary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет записей с этими настройками.
        /// </summary>
        public static string NoFeatureRecords {
            get {
                return ResourceManager.GetString("NoFeatureRecords", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Фильтр не выставлен.
        /// </summary>
        public static string NoFilter {
            get {
                return ResourceManager.GetString("NoFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нету групп.
        /// </summary>
        public static string NoGroups {
            get {
                return ResourceManager.GetString("NoGroups", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Интернета.
        /// </summary>
        public static string NoInternet {
            get {
                return ResourceManager.GetString("NoInternet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Проверьте ваше подключение к сети Интернет. Мы не можем проверить, доступна ли следующая версия, пока не будет выполнено подключение..
        /// </summary>
        public static string NoInternetMsg1 {
            get {
                return ResourceManager.GetString("NoInternetMsg1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Также можете позвонить Tariscope службе поддержки с 09-00 до 18-00, в понедельник-пятницу по Украинскому времени..
        /// </summary>
        public static string NoInternetMsg2 {
            get {
                return ResourceManager.GetString("NoInternetMsg2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Подписаться на обновления и получить более подробную информацию о выпуске можно через форуму https://.
        /// </summary>
        public static string NoInternetMsg3 {
            get {
                return ResourceManager.GetString("NoInternetMsg3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не привязан.
        /// </summary>
        public static string NoLinked {
            get {
                return ResourceManager.GetString("NoLinked", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Некоторые функции для добавления, изменения или удаления записей недоступны в пробном режиме. По истечении испытательного срока программы для Интернет-администратора вы можете подать заявку на полную версию программы. Чтобы подать заявку. .
        /// </summary>
        public static string NonTrialFuncMsgPart1 {
            get {
                return ResourceManager.GetString("NonTrialFuncMsgPart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to нажмите эту ссылку.
        /// </summary>
        public static string NonTrialFuncMsgPart2 {
            get {
                return ResourceManager.GetString("NonTrialFuncMsgPart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to  для запроса электронного письма.
        /// </summary>
        public static string NonTrialFuncMsgPart3 {
            get {
                return ResourceManager.GetString("NonTrialFuncMsgPart3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Уведомление в нерабочее время.
        /// </summary>
        public static string NonWorktimeNotifrication {
            get {
                return ResourceManager.GetString("NonWorktimeNotifrication", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет планов.
        /// </summary>
        public static string NoPlans {
            get {
                return ResourceManager.GetString("NoPlans", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет установленных тарифных планов. Нажмите здесь, чтобы установить Тариф.
        /// </summary>
        public static string NoPlansMessage {
            get {
                return ResourceManager.GetString("NoPlansMessage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет предварительного просмотра.
        /// </summary>
        public static string NoPreview {
            get {
                return ResourceManager.GetString("NoPreview", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет предварительного просмотра.
        /// </summary>
        public static string NoPreviewText {
            get {
                return ResourceManager.GetString("NoPreviewText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет тарифа.
        /// </summary>
        public static string NoRate {
            get {
                return ResourceManager.GetString("NoRate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет доступных ставок.
        /// </summary>
        public static string NoRateServices {
            get {
                return ResourceManager.GetString("NoRateServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет последних вызовов.
        /// </summary>
        public static string NoRecentCalls {
            get {
                return ResourceManager.GetString("NoRecentCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Без ограничения.
        /// </summary>
        public static string NoRestrict {
            get {
                return ResourceManager.GetString("NoRestrict", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не выбран скрипт.
        /// </summary>
        public static string NoScript {
            get {
                return ResourceManager.GetString("NoScript", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Файл не выбран.
        /// </summary>
        public static string NoSelectFile {
            get {
                return ResourceManager.GetString("NoSelectFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не найдены сервис, начисления которого можно пересчитать.
        /// </summary>
        public static string NoServiceToTaxMsg {
            get {
                return ResourceManager.GetString("NoServiceToTaxMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отсутствует доступ к командной строке.
        /// </summary>
        public static string NotAccessToCommNodes {
            get {
                return ResourceManager.GetString("NotAccessToCommNodes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет доступных групп.
        /// </summary>
        public static string NotAllowedGroups {
            get {
                return ResourceManager.GetString("NotAllowedGroups", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to НЕ ЦЕПЬ.
        /// </summary>
        public static string NotChain {
            get {
                return ResourceManager.GetString("NotChain", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не подключен.
        /// </summary>
        public static string NotConnected {
            get {
                return ResourceManager.GetString("NotConnected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не все тарифы были удалены. Проверьте список активных тарифов и их настройки.
        /// </summary>
        public static string NotDeletedRatesMsg {
            get {
                return ResourceManager.GetString("NotDeletedRatesMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Заметка.
        /// </summary>
        public static string Note {
            get {
                return ResourceManager.GetString("Note", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не завершен.
        /// </summary>
        public static string NotEnded {
            get {
                return ResourceManager.GetString("NotEnded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Заметка.
        /// </summary>
        public static string NotePlaceholder {
            get {
                return ResourceManager.GetString("NotePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Дубликатов не найдено!.
        /// </summary>
        public static string NotFoundDuplicates {
            get {
                return ResourceManager.GetString("NotFoundDuplicates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to По указанному вами запросу не найдено ни одного начисления. Чтобы увидеть начисления, настройте и выполните поиск в начислениях программы. Выполнив поиск в начислениях программы, вы сможете настроить информацию об абонентах с использованием данных начислений..
        /// </summary>
        public static string NotFoundMessagePart1 {
            get {
                return ResourceManager.GetString("NotFoundMessagePart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Поиск.
        /// </summary>
        public static string NotFoundMessagePart2 {
            get {
                return ResourceManager.GetString("NotFoundMessagePart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Эту процедуру можно использовать, когда нет доступных обновлений.
        /// </summary>
        public static string NotFoundMessagePart3 {
            get {
                return ResourceManager.GetString("NotFoundMessagePart3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The application update check will fail. You can download the latest update from the support site.
        /// </summary>
        public static string NotFoundMessagePart4 {
            get {
                return ResourceManager.GetString("NotFoundMessagePart4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Произошла ошибка сохранения обновлений в оповещение и почтовую рассылку. Сбой обновления.
        /// </summary>
        public static string NotificationAndMailingSaveError {
            get {
                return ResourceManager.GetString("NotificationAndMailingSaveError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Обновление оповещений и почтовой рассылки завершено! Каждый вход из вашего аккаунта проверяется с помощью метода двух факторов.
        /// </summary>
        public static string NotificationAndMailingSaveSaccess {
            get {
                return ResourceManager.GetString("NotificationAndMailingSaveSaccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отправка не выполнена. Ошибка отправки.
        /// </summary>
        public static string NotificationAndMailingSentError {
            get {
                return ResourceManager.GetString("NotificationAndMailingSentError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отправлено. Проверьте почтовый ящик.
        /// </summary>
        public static string NotificationAndMailingSentSuccess {
            get {
                return ResourceManager.GetString("NotificationAndMailingSentSuccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Оправлено. Проверьте почтовый ящик.
        /// </summary>
        public static string NotificationAndMailingSentTest {
            get {
                return ResourceManager.GetString("NotificationAndMailingSentTest", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Оповещения и почтовая рсылка.
        /// </summary>
        public static string NotificationAndMailingTitle {
            get {
                return ResourceManager.GetString("NotificationAndMailingTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Уведомления.
        /// </summary>
        public static string Notifications {
            get {
                return ResourceManager.GetString("Notifications", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет коррекции часового пояса.
        /// </summary>
        public static string Notimezonecorrection {
            get {
                return ResourceManager.GetString("Notimezonecorrection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не установлено.
        /// </summary>
        public static string NotInstalled {
            get {
                return ResourceManager.GetString("NotInstalled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не установлен.
        /// </summary>
        public static string NotInstalledTariff {
            get {
                return ResourceManager.GetString("NotInstalledTariff", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не предусмотрено.
        /// </summary>
        public static string NotOverride {
            get {
                return ResourceManager.GetString("NotOverride", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ничего не выбрано.
        /// </summary>
        public static string NotSelected {
            get {
                return ResourceManager.GetString("NotSelected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не выбран PBX.
        /// </summary>
        public static string NotSelectedPBXMsg {
            get {
                return ResourceManager.GetString("NotSelectedPBXMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Без указания.
        /// </summary>
        public static string NotSpecified {
            get {
                return ResourceManager.GetString("NotSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не запущен.
        /// </summary>
        public static string NotStarted {
            get {
                return ResourceManager.GetString("NotStarted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Эта страница не предусматривает чтение деталей указанного PBX.
        /// </summary>
        public static string NotSupportPbxDetails {
            get {
                return ResourceManager.GetString("NotSupportPbxDetails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Отмена.
        /// </summary>
        public static string NotUpdate {
            get {
                return ResourceManager.GetString("NotUpdate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нет рабочих заказов.
        /// </summary>
        public static string NoWorkOrders {
            get {
                return ResourceManager.GetString("NoWorkOrders", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Необходимо указать категории для использования класса ограничения.
        /// </summary>
        public static string NullAdvancedSettings {
            get {
                return ResourceManager.GetString("NullAdvancedSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Число.
        /// </summary>
        public static string Number {
            get {
                return ResourceManager.GetString("Number", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Получаемая сторона.
        /// </summary>
        public static string NumberA {
            get {
                return ResourceManager.GetString("NumberA", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Номер учетной записи.
        /// </summary>
        public static string NumberAccount {
            get {
                return ResourceManager.GetString("NumberAccount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Вызывающая сторона.
        /// </summary>
        public static string NumberB {
            get {
                return ResourceManager.GetString("NumberB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Номер кеша.
        /// </summary>
        public static string NumberCache {
            get {
                return ResourceManager.GetString("NumberCache", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Нумерационная зона.
        /// </summary>
        public static string NumberingZone {
            get {
                return ResourceManager.GetString("NumberingZone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to IP-Номер абонента.
        /// </summary>
        public static string NumberIPAddressOfAbonent {
            get {
                return ResourceManager.GetString("NumberIPAddressOfAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Длина номера.
        /// </summary>
        public static string NumberLength {
            get {
                return ResourceManager.GetString("NumberLength", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пример: 5, если дата ограничена пять дней и ключ. Оставьте поле пустым, если дата не ограничена.
        /// </summary>
        public static string NumberLengthPlaceholder {
            get {
                return ResourceManager.GetString("NumberLengthPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Количество кодов.
        /// </summary>
        public static string NumberOfcodes {
            get {
                return ResourceManager.GetString("NumberOfcodes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Номер или IP.
        /// </summary>
        public static string NumberOrIP {
            get {
                return ResourceManager.GetString("NumberOrIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Введите число, код, наименование.
        /// </summary>
        public static string NumberPlaceholder {
            get {
                return ResourceManager.GetString("NumberPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to План открытия номера для расчета исходящей стоимости.
        /// </summary>
        public static string NumberPlanDirectionDetection {
            get {
                return ResourceManager.GetString("NumberPlanDirectionDetection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Количество активных звонков.
        /// </summary>
        public static string ObserverActiveCalls {
            get {
                return ResourceManager.GetString("ObserverActiveCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Конфигурация Observer.
        /// </summary>
        public static string ObserverConfiguration {
            get {
                return ResourceManager.GetString("ObserverConfiguration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Активные почти в реальном времени.
        /// </summary>
        public static string ObserverCurentCalls {
            get {
                return ResourceManager.GetString("ObserverCurentCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Управление с использованием Observer.
        /// </summary>
        public static string ObserverManagement {
            get {
                return ResourceManager.GetString("ObserverManagement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Не настроено (отключено).
        /// </summary>
        public static string ObserverNotConfigured {
            get {
                return ResourceManager.GetString("ObserverNotConfigured", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Конфигурация Observer не создана.
        /// </summary>
        public static string ObserverNotCreated {
            get {
                return ResourceManager.GetString("ObserverNotCreated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Observer может потребоваться для использования классов ограничения. Выбор общих категорий, которые будут включать в себя все категории.
        /// </summary>
        public static string ObserverRightDesc {
            get {
                return ResourceManager.GetString("ObserverRightDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Observer может потребоваться для работы. Например, функция Network, наблюдения за вызовами и  активных вызовов.
        /// </summary>
        public static string ObserverRightsFullDesc {
            get {
                return ResourceManager.GetString("ObserverRightsFullDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Observer.
        /// </summary>
        public static string ObserverRightTitle {
            get {
                return ResourceManager.GetString("ObserverRightTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Скрипты Observer.
        /// </summary>
        public static string ObserverScripts {
            get {
                return ResourceManager.GetString("ObserverScripts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Автоматическое подключение.
        /// </summary>
        public static string ObserverScriptsAutoconnectionDate {
            get {
                return ResourceManager.GetString("ObserverScriptsAutoconnectionDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Интервал.
        /// </summary>
        public static string ObserverScriptsInterval {
            get {
                return ResourceManager.GetString("ObserverScriptsInterval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Пример: Секунд, если дата ограничена пять дней и ключ. Оставьте пустым, если дата не ограничена.
        /// </summary>
        public static string ObserverScriptsIntervalPlaceholder {
            get {
                return ResourceManager.GetString("ObserverScriptsIntervalPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Скрипты.
        /// </summary>
        public static string ObserverScriptsTitle {
            get {
                return ResourceManager.GetString("ObserverScriptsTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Интервал для Unrestrict.
        /// </summary>
        public static string ObserverScriptsUnrestrictInterval {
            get {
                return ResourceManager.GetString("ObserverScriptsUnrestrictInterval", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Служба Observer.
        /// </summary>
        public static string ObserverService {
            get {
                return ResourceManager.GetString("ObserverService", resourceCulture);
            }
        }
    }
}
