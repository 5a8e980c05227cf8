namespace QuataRo.Tariscope.WebAdministration.Resources {
    /// <summary>
    ///   Класс ресурса со строгой типизацией для поиска локализованных строк и т.д.
    /// </summary>
    // Этот класс создан автоматически классом StronglyTypedResourceBuilder
    // с помощью такого средства, как ResGen или Visual Studio.
    // Для добавления или удаления члена измените файл .ResX и снова запустите ResGen
    // с параметром /str или перестройте свой проект VS.
    public partial class Resource {
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Фильтры.
        /// </summary>
        public static string ViewFilters {
            get {
                return ResourceManager.GetString("ViewFilters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сервис.
        /// </summary>
        public static string ViewforServicesTitle {
            get {
                return ResourceManager.GetString("ViewforServicesTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на С.
        /// </summary>
        public static string ViewFrom {
            get {
                return ResourceManager.GetString("ViewFrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Город.
        /// </summary>
        public static string ViewFromCity {
            get {
                return ResourceManager.GetString("ViewFromCity", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на А-Номер.
        /// </summary>
        public static string ViewFromPlace {
            get {
                return ResourceManager.GetString("ViewFromPlace", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на А-Номер-Город.
        /// </summary>
        public static string ViewFromTitle {
            get {
                return ResourceManager.GetString("ViewFromTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Общие.
        /// </summary>
        public static string ViewGeneral {
            get {
                return ResourceManager.GetString("ViewGeneral", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Общие.
        /// </summary>
        public static string ViewGeneralTab {
            get {
                return ResourceManager.GetString("ViewGeneralTab", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группа добавлена!.
        /// </summary>
        public static string ViewGroupAdded {
            get {
                return ResourceManager.GetString("ViewGroupAdded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Поля группировки.
        /// </summary>
        public static string ViewGroupBy {
            get {
                return ResourceManager.GetString("ViewGroupBy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группа с таким именем уже существует!.
        /// </summary>
        public static string ViewGroupExist {
            get {
                return ResourceManager.GetString("ViewGroupExist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группировка.
        /// </summary>
        public static string ViewGroupingBtn {
            get {
                return ResourceManager.GetString("ViewGroupingBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группировка.
        /// </summary>
        public static string ViewGroupingTitle {
            get {
                return ResourceManager.GetString("ViewGroupingTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Тип таблицы.
        /// </summary>
        public static string ViewGroupingType {
            get {
                return ResourceManager.GetString("ViewGroupingType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Средний.
        /// </summary>
        public static string ViewGroupingTypeAVG {
            get {
                return ResourceManager.GetString("ViewGroupingTypeAVG", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Количество.
        /// </summary>
        public static string ViewGroupingTypeCOUNT {
            get {
                return ResourceManager.GetString("ViewGroupingTypeCOUNT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Детали.
        /// </summary>
        public static string ViewGroupingTypeDEF {
            get {
                return ResourceManager.GetString("ViewGroupingTypeDEF", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По полю.
        /// </summary>
        public static string ViewGroupingTypeField {
            get {
                return ResourceManager.GetString("ViewGroupingTypeField", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Максимум.
        /// </summary>
        public static string ViewGroupingTypeMAX {
            get {
                return ResourceManager.GetString("ViewGroupingTypeMAX", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Минимум.
        /// </summary>
        public static string ViewGroupingTypeMIN {
            get {
                return ResourceManager.GetString("ViewGroupingTypeMIN", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Итого.
        /// </summary>
        public static string ViewGroupingTypeSUM {
            get {
                return ResourceManager.GetString("ViewGroupingTypeSUM", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Управление группами.
        /// </summary>
        public static string ViewGroupManagament {
            get {
                return ResourceManager.GetString("ViewGroupManagament", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Имя группы.
        /// </summary>
        public static string ViewGroupName {
            get {
                return ResourceManager.GetString("ViewGroupName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Имя группы.
        /// </summary>
        public static string ViewGroupNamePlaceholder {
            get {
                return ResourceManager.GetString("ViewGroupNamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группа успешно переименована.
        /// </summary>
        public static string ViewGroupRenamed {
            get {
                return ResourceManager.GetString("ViewGroupRenamed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на При переименовании группы произошла ошибка!.
        /// </summary>
        public static string ViewGroupRenameWrong {
            get {
                return ResourceManager.GetString("ViewGroupRenameWrong", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сохранено.
        /// </summary>
        public static string ViewHasSaved {
            get {
                return ResourceManager.GetString("ViewHasSaved", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Отображать.
        /// </summary>
        public static string ViewIPTrafficType {
            get {
                return ResourceManager.GetString("ViewIPTrafficType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Последнее изменение.
        /// </summary>
        public static string ViewLastMidificationDate {
            get {
                return ResourceManager.GetString("ViewLastMidificationDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По
        /// </summary>
        public static string ViewLoadMorePart1 {
            get {
                return ResourceManager.GetString("ViewLoadMorePart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на строк, загрузить ещё.
        /// </summary>
        public static string ViewLoadMorePart2 {
            get {
                return ResourceManager.GetString("ViewLoadMorePart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Месяц.
        /// </summary>
        public static string ViewMonth {
            get {
                return ResourceManager.GetString("ViewMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Перемещать.
        /// </summary>
        public static string ViewMove {
            get {
                return ResourceManager.GetString("ViewMove", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Имя.
        /// </summary>
        public static string ViewName {
            get {
                return ResourceManager.GetString("ViewName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Имя не может быть пустым!.
        /// </summary>
        public static string ViewNameCannotBeEmpty {
            get {
                return ResourceManager.GetString("ViewNameCannotBeEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Имя.
        /// </summary>
        public static string ViewNameCreate {
            get {
                return ResourceManager.GetString("ViewNameCreate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Имя.
        /// </summary>
        public static string ViewNamePlaceholder {
            get {
                return ResourceManager.GetString("ViewNamePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Новое обращение.
        /// </summary>
        public static string ViewNewIPTitle {
            get {
                return ResourceManager.GetString("ViewNewIPTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Следующий фильтр.
        /// </summary>
        public static string ViewNextFilter {
            get {
                return ResourceManager.GetString("ViewNextFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите колонки в &quot;Фильтры&quot; или добавьте в &quot;Отображать колонки&quot; .
        /// </summary>
        public static string ViewNoSelectedFields {
            get {
                return ResourceManager.GetString("ViewNoSelectedFields", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Параметр не выбран.
        /// </summary>
        public static string ViewNotSelectedMsg {
            get {
                return ResourceManager.GetString("ViewNotSelectedMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Фильтрация по номерам.
        /// </summary>
        public static string ViewNumbersFilter {
            get {
                return ResourceManager.GetString("ViewNumbersFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ИЛИ.
        /// </summary>
        public static string ViewOr {
            get {
                return ResourceManager.GetString("ViewOr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Владелец.
        /// </summary>
        public static string ViewOwner {
            get {
                return ResourceManager.GetString("ViewOwner", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Период.
        /// </summary>
        public static string ViewPeriod {
            get {
                return ResourceManager.GetString("ViewPeriod", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Произвольный период.
        /// </summary>
        public static string ViewPeriodCustom {
            get {
                return ResourceManager.GetString("ViewPeriodCustom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на С.
        /// </summary>
        public static string ViewPeriodFrom {
            get {
                return ResourceManager.GetString("ViewPeriodFrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Прошлый месяц.
        /// </summary>
        public static string ViewPeriodLMonth {
            get {
                return ResourceManager.GetString("ViewPeriodLMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Прошлая неделя.
        /// </summary>
        public static string ViewPeriodLWeek {
            get {
                return ResourceManager.GetString("ViewPeriodLWeek", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Прошлый год.
        /// </summary>
        public static string ViewPeriodLYear {
            get {
                return ResourceManager.GetString("ViewPeriodLYear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Месяц.
        /// </summary>
        public static string ViewPeriodMonth {
            get {
                return ResourceManager.GetString("ViewPeriodMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на От начала месяца.
        /// </summary>
        public static string ViewPeriodSMonth {
            get {
                return ResourceManager.GetString("ViewPeriodSMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на От начала года.
        /// </summary>
        public static string ViewPeriodSYear {
            get {
                return ResourceManager.GetString("ViewPeriodSYear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Период.
        /// </summary>
        public static string ViewPeriodTitle {
            get {
                return ResourceManager.GetString("ViewPeriodTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Текущий месяц.
        /// </summary>
        public static string ViewPeriodTMonth {
            get {
                return ResourceManager.GetString("ViewPeriodTMonth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По.
        /// </summary>
        public static string ViewPeriodTo {
            get {
                return ResourceManager.GetString("ViewPeriodTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сегодня.
        /// </summary>
        public static string ViewPeriodToday {
            get {
                return ResourceManager.GetString("ViewPeriodToday", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Текущая неделя.
        /// </summary>
        public static string ViewPeriodTWeek {
            get {
                return ResourceManager.GetString("ViewPeriodTWeek", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Текущий год.
        /// </summary>
        public static string ViewPeriodTYear {
            get {
                return ResourceManager.GetString("ViewPeriodTYear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Год.
        /// </summary>
        public static string ViewPeriodYear {
            get {
                return ResourceManager.GetString("ViewPeriodYear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Вчера.
        /// </summary>
        public static string ViewPeriodYesterday {
            get {
                return ResourceManager.GetString("ViewPeriodYesterday", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Порт.
        /// </summary>
        public static string ViewPort {
            get {
                return ResourceManager.GetString("ViewPort", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Порт.
        /// </summary>
        public static string ViewPortPlaceholder {
            get {
                return ResourceManager.GetString("ViewPortPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Празыдщий фильтр.
        /// </summary>
        public static string ViewPrevFilter {
            get {
                return ResourceManager.GetString("ViewPrevFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Код проекта.
        /// </summary>
        public static string ViewProjectCode {
            get {
                return ResourceManager.GetString("ViewProjectCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Протокол.
        /// </summary>
        public static string ViewProtocol {
            get {
                return ResourceManager.GetString("ViewProtocol", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Протокол.
        /// </summary>
        public static string ViewProtocolPlcaholder {
            get {
                return ResourceManager.GetString("ViewProtocolPlcaholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Перезаряд.
        /// </summary>
        public static string ViewRecharge {
            get {
                return ResourceManager.GetString("ViewRecharge", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Перезарядить все записи.
        /// </summary>
        public static string ViewRechargeAll {
            get {
                return ResourceManager.GetString("ViewRechargeAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Перезарядить выделенные записи.
        /// </summary>
        public static string ViewRechargeSelected {
            get {
                return ResourceManager.GetString("ViewRechargeSelected", resourceCulture);
            }
        }

        /// <summary>
        ///   Ищет локализованную строку, похожую на Перезарядить с трассировкой.
        /// </summary>
        public static string ViewRechargeWithTracing {
            get {
                return ResourceManager.GetString("ViewRechargeWithTracing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Тип записи.
        /// </summary>
        public static string ViewRecordType {
            get {
                return ResourceManager.GetString("ViewRecordType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Типы записей.
        /// </summary>
        public static string ViewRecTypesPlaceholder {
            get {
                return ResourceManager.GetString("ViewRecTypesPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Тип записей.
        /// </summary>
        public static string ViewRecTypetitle {
            get {
                return ResourceManager.GetString("ViewRecTypetitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Переносить.
        /// </summary>
        public static string ViewRelocating {
            get {
                return ResourceManager.GetString("ViewRelocating", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Возобновить.
        /// </summary>
        public static string ViewReopen {
            get {
                return ResourceManager.GetString("ViewReopen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сброс фильтра.
        /// </summary>
        public static string ViewResetFilter {
            get {
                return ResourceManager.GetString("ViewResetFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сброс группы.
        /// </summary>
        public static string ViewResetGroup {
            get {
                return ResourceManager.GetString("ViewResetGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сброс всей сортировки.
        /// </summary>
        public static string ViewResetSelectedFieldSort {
            get {
                return ResourceManager.GetString("ViewResetSelectedFieldSort", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сброс сортировки.
        /// </summary>
        public static string ViewResetSort {
            get {
                return ResourceManager.GetString("ViewResetSort", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Кол-во строк.
        /// </summary>
        public static string ViewRowLimit {
            get {
                return ResourceManager.GetString("ViewRowLimit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Кол-во строк.
        /// </summary>
        public static string ViewRowLimitPlaceholder {
            get {
                return ResourceManager.GetString("ViewRowLimitPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Загрузка строк завершена.
        /// </summary>
        public static string ViewRowsLoadingComplete {
            get {
                return ResourceManager.GetString("ViewRowsLoadingComplete", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сохранить фильтр.
        /// </summary>
        public static string ViewSaveFilter {
            get {
                return ResourceManager.GetString("ViewSaveFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сохранить представление.
        /// </summary>
        public static string ViewSaveView {
            get {
                return ResourceManager.GetString("ViewSaveView", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на И.
        /// </summary>
        public static string ViewSDAnd {
            get {
                return ResourceManager.GetString("ViewSDAnd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на И не.
        /// </summary>
        public static string ViewSDAndNot {
            get {
                return ResourceManager.GetString("ViewSDAndNot", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ИЛИ.
        /// </summary>
        public static string ViewSDOr {
            get {
                return ResourceManager.GetString("ViewSDOr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выбрать.
        /// </summary>
        public static string ViewSelect {
            get {
                return ResourceManager.GetString("ViewSelect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выбрать.
        /// </summary>
        public static string ViewSelectAbonent {
            get {
                return ResourceManager.GetString("ViewSelectAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите колонку.
        /// </summary>
        public static string ViewSelectColumn {
            get {
                return ResourceManager.GetString("ViewSelectColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите фильтр.
        /// </summary>
        public static string ViewSelectedFilter {
            get {
                return ResourceManager.GetString("ViewSelectedFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите группу.
        /// </summary>
        public static string ViewSelectGroup {
            get {
                return ResourceManager.GetString("ViewSelectGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите группу и колонки.
        /// </summary>
        public static string ViewSelectGroupColumns {
            get {
                return ResourceManager.GetString("ViewSelectGroupColumns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите сервис.
        /// </summary>
        public static string ViewSelectServices {
            get {
                return ResourceManager.GetString("ViewSelectServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выберите колонку сортировки и тип сортировки.
        /// </summary>
        public static string ViewSelectSortColumns {
            get {
                return ResourceManager.GetString("ViewSelectSortColumns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Тип сервиса.
        /// </summary>
        public static string ViewServicesType {
            get {
                return ResourceManager.GetString("ViewServicesType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группа Представлений успешно удалена.
        /// </summary>
        public static string ViewsGroupDeleted {
            get {
                return ResourceManager.GetString("ViewsGroupDeleted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Удалить все представления принадлежащие к ней?.
        /// </summary>
        public static string ViewsGroupDeleteViewsToo {
            get {
                return ResourceManager.GetString("ViewsGroupDeleteViewsToo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Для удаления представления необходимо сначала удалить его из группы.
        /// </summary>
        public static string ViewsGroupDontDeleted {
            get {
                return ResourceManager.GetString("ViewsGroupDontDeleted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Делиться.
        /// </summary>
        public static string ViewSharingBtn {
            get {
                return ResourceManager.GetString("ViewSharingBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Пользователи, которым можно назначать права выбранного представления..
        /// </summary>
        public static string ViewSharingMsg {
            get {
                return ResourceManager.GetString("ViewSharingMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Права доступа.
        /// </summary>
        public static string ViewSharingTitle {
            get {
                return ResourceManager.GetString("ViewSharingTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Показать запрос.
        /// </summary>
        public static string ViewShowQuery {
            get {
                return ResourceManager.GetString("ViewShowQuery", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Показать связанные данные.
        /// </summary>
        public static string ViewShowRelated {
            get {
                return ResourceManager.GetString("ViewShowRelated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Показать SQL.
        /// </summary>
        public static string ViewShowSQL {
            get {
                return ResourceManager.GetString("ViewShowSQL", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Список.
        /// </summary>
        public static string ViewsList {
            get {
                return ResourceManager.GetString("ViewsList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Открыть.
        /// </summary>
        public static string ViewsOpen {
            get {
                return ResourceManager.GetString("ViewsOpen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сортировка.
        /// </summary>
        public static string ViewSortBtn {
            get {
                return ResourceManager.GetString("ViewSortBtn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Направление сортировки.
        /// </summary>
        public static string ViewSortDirection {
            get {
                return ResourceManager.GetString("ViewSortDirection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По возрастанию.
        /// </summary>
        public static string ViewSortingAsc {
            get {
                return ResourceManager.GetString("ViewSortingAsc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По убыванию.
        /// </summary>
        public static string ViewSortingDesc {
            get {
                return ResourceManager.GetString("ViewSortingDesc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сортировка.
        /// </summary>
        public static string ViewSortingTitle {
            get {
                return ResourceManager.GetString("ViewSortingTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Прочие.
        /// </summary>
        public static string ViewsOther {
            get {
                return ResourceManager.GetString("ViewsOther", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Категория.
        /// </summary>
        public static string ViewSource {
            get {
                return ResourceManager.GetString("ViewSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на A-B список.
        /// </summary>
        public static string ViewSourceListAB {
            get {
                return ResourceManager.GetString("ViewSourceListAB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Автопоиск.
        /// </summary>
        public static string ViewSourceListAuto {
            get {
                return ResourceManager.GetString("ViewSourceListAuto", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Внешний номер.
        /// </summary>
        public static string ViewSourceListExternalNumber {
            get {
                return ResourceManager.GetString("ViewSourceListExternalNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Шлюз.
        /// </summary>
        public static string ViewSourceListGateway {
            get {
                return ResourceManager.GetString("ViewSourceListGateway", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группа.
        /// </summary>
        public static string ViewSourceListGroup {
            get {
                return ResourceManager.GetString("ViewSourceListGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Группы.
        /// </summary>
        public static string ViewSourceListGroups {
            get {
                return ResourceManager.GetString("ViewSourceListGroups", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Список.
        /// </summary>
        public static string ViewSourceListList {
            get {
                return ResourceManager.GetString("ViewSourceListList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Номер,IP адрес.
        /// </summary>
        public static string ViewSourceListNumberIP {
            get {
                return ResourceManager.GetString("ViewSourceListNumberIP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Где искать.
        /// </summary>
        public static string ViewSourceTitle {
            get {
                return ResourceManager.GetString("ViewSourceTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Чего искать.
        /// </summary>
        public static string ViewSourceValue {
            get {
                return ResourceManager.GetString("ViewSourceValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Вы действительно хотите выполнить SQL запрос?.
        /// </summary>
        public static string ViewSQLAlertMsg {
            get {
                return ResourceManager.GetString("ViewSQLAlertMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на SQL редактор.
        /// </summary>
        public static string ViewSQLEditorTitle {
            get {
                return ResourceManager.GetString("ViewSQLEditorTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Ошибка!.
        /// </summary>
        public static string ViewSQLError {
            get {
                return ResourceManager.GetString("ViewSQLError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на SQL фильтр.
        /// </summary>
        public static string ViewSqlFilter {
            get {
                return ResourceManager.GetString("ViewSqlFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Общедоступные.
        /// </summary>
        public static string ViewsShared {
            get {
                return ResourceManager.GetString("ViewsShared", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Стандартные.
        /// </summary>
        public static string ViewsStandart {
            get {
                return ResourceManager.GetString("ViewsStandart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Представления, необходимые для телефонии.
        /// </summary>
        public static string ViewsToTelephone {
            get {
                return ResourceManager.GetString("ViewsToTelephone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Подгруппы.
        /// </summary>
        public static string ViewSubgroups {
            get {
                return ResourceManager.GetString("ViewSubgroups", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Свои.
        /// </summary>
        public static string ViewsYours {
            get {
                return ResourceManager.GetString("ViewsYours", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Причина расторжения.
        /// </summary>
        public static string ViewTerminateReason {
            get {
                return ResourceManager.GetString("ViewTerminateReason", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Причина расторжения.
        /// </summary>
        public static string ViewTermPlaceholder {
            get {
                return ResourceManager.GetString("ViewTermPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на С.
        /// </summary>
        public static string ViewTimeDayFrom {
            get {
                return ResourceManager.GetString("ViewTimeDayFrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По.
        /// </summary>
        public static string ViewTimeDayTo {
            get {
                return ResourceManager.GetString("ViewTimeDayTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По.
        /// </summary>
        public static string ViewTo {
            get {
                return ResourceManager.GetString("ViewTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Город.
        /// </summary>
        public static string ViewToCity {
            get {
                return ResourceManager.GetString("ViewToCity", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на В-Номер.
        /// </summary>
        public static string ViewToPlace {
            get {
                return ResourceManager.GetString("ViewToPlace", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Всего строк.
        /// </summary>
        public static string ViewTotalRows {
            get {
                return ResourceManager.GetString("ViewTotalRows", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на В-Номер-Город.
        /// </summary>
        public static string ViewToTitle {
            get {
                return ResourceManager.GetString("ViewToTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Терминированый номер.
        /// </summary>
        public static string ViewTReason {
            get {
                return ResourceManager.GetString("ViewTReason", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ТТА.
        /// </summary>
        public static string ViewTTA {
            get {
                return ResourceManager.GetString("ViewTTA", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ТТА в секундах, с.
        /// </summary>
        public static string ViewTtaFrom {
            get {
                return ResourceManager.GetString("ViewTtaFrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ТТА в секундах, по.
        /// </summary>
        public static string ViewTtaTo {
            get {
                return ResourceManager.GetString("ViewTtaTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Тип.
        /// </summary>
        public static string ViewType {
            get {
                return ResourceManager.GetString("ViewType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Звонки.
        /// </summary>
        public static string ViewTypeCalls {
            get {
                return ResourceManager.GetString("ViewTypeCalls", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на IPv4-трафик.
        /// </summary>
        public static string ViewTypeIPv4Traffic {
            get {
                return ResourceManager.GetString("ViewTypeIPv4Traffic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Услуги.
        /// </summary>
        public static string ViewTypeServices {
            get {
                return ResourceManager.GetString("ViewTypeServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Тип записей.
        /// </summary>
        public static string ViewTypetitle {
            get {
                return ResourceManager.GetString("ViewTypetitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Пользователь.
        /// </summary>
        public static string ViewUser {
            get {
                return ResourceManager.GetString("ViewUser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По группам.
        /// </summary>
        public static string ViewWGroup {
            get {
                return ResourceManager.GetString("ViewWGroup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Без группировки.
        /// </summary>
        public static string ViewWithoutGroping {
            get {
                return ResourceManager.GetString("ViewWithoutGroping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Без сортировки.
        /// </summary>
        public static string ViewWithoutSorting {
            get {
                return ResourceManager.GetString("ViewWithoutSorting", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Год.
        /// </summary>
        public static string ViewYear {
            get {
                return ResourceManager.GetString("ViewYear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Нарушение условий.
        /// </summary>
        public static string ViolationOfTerms {
            get {
                return ResourceManager.GetString("ViolationOfTerms", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Абонент&lt;br&gt;с признаком нарушения условий договора по оплатам.
        /// </summary>
        public static string ViolationOfTermsMsg {
            get {
                return ResourceManager.GetString("ViolationOfTermsMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Гость.
        /// </summary>
        public static string VirtualAbonent {
            get {
                return ResourceManager.GetString("VirtualAbonent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Виртуальный.
        /// </summary>
        public static string VirualSubscriber {
            get {
                return ResourceManager.GetString("VirualSubscriber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сработал порог 80%!.
        /// </summary>
        public static string WarningAlertTitle {
            get {
                return ResourceManager.GetString("WarningAlertTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Предупредительный порог.
        /// </summary>
        public static string WarningThreshold {
            get {
                return ResourceManager.GetString("WarningThreshold", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Предупредительный порог.
        /// </summary>
        public static string WarningThresholdPlaceholder {
            get {
                return ResourceManager.GetString("WarningThresholdPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на 1-Инициализация сервиса.<br />
        ///2-Проверка данных.
        /// </summary>
        public static string WatchdogBodyTemplate {
            get {
                return ResourceManager.GetString("WatchdogBodyTemplate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на При попытке отправить сообщение произошла ошибка.&lt;br /&gt;
        ///Сообщение не отправлено..
        /// </summary>
        public static string WatchdogNotificationError {
            get {
                return ResourceManager.GetString("WatchdogNotificationError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Превышен порог
        /// </summary>
        public static string WatchdogPart1 {
            get {
                return ResourceManager.GetString("WatchdogPart1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на %
        ///Требуется немедленная реакция!!!.
        /// </summary>
        public static string WatchdogPart2 {
            get {
                return ResourceManager.GetString("WatchdogPart2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Сервис осуществляющий наблюдепние за БД.
        /// </summary>
        public static string WatchdogSvcDescription {
            get {
                return ResourceManager.GetString("WatchdogSvcDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ToperoWatchdog.
        /// </summary>
        public static string WatchdogSvcName {
            get {
                return ResourceManager.GetString("WatchdogSvcName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Способы добавления ДН..
        /// </summary>
        public static string WaysToAddDN {
            get {
                return ResourceManager.GetString("WaysToAddDN", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Авторизация.
        /// </summary>
        public static string WebCabinet {
            get {
                return ResourceManager.GetString("WebCabinet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Вход в кабинет.
        /// </summary>
        public static string WebCabinetAccess {
            get {
                return ResourceManager.GetString("WebCabinetAccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Пароль.
        /// </summary>
        public static string WebPassword {
            get {
                return ResourceManager.GetString("WebPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на версия dev.
        /// </summary>
        public static string WebVersion {
            get {
                return ResourceManager.GetString("WebVersion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Среда.
        /// </summary>
        public static string Wednesday {
            get {
                return ResourceManager.GetString("Wednesday", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выходные.
        /// </summary>
        public static string Weekend {
            get {
                return ResourceManager.GetString("Weekend", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выходные и праздники.
        /// </summary>
        public static string WeekendsHolidays {
            get {
                return ResourceManager.GetString("WeekendsHolidays", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Ничего не найдено.
        /// </summary>
        public static string WellEmpty {
            get {
                return ResourceManager.GetString("WellEmpty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Где его найти?.
        /// </summary>
        public static string WhereFindID {
            get {
                return ResourceManager.GetString("WhereFindID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Видно только Вам.
        /// </summary>
        public static string WhomtToShow {
            get {
                return ResourceManager.GetString("WhomtToShow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Видно всем пользователям.
        /// </summary>
        public static string WhoToDisplay {
            get {
                return ResourceManager.GetString("WhoToDisplay", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Почему это нужно увидеть?.
        /// </summary>
        public static string WhySeeIt {
            get {
                return ResourceManager.GetString("WhySeeIt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Общий доступ.
        /// </summary>
        public static string WidgetAccess {
            get {
                return ResourceManager.GetString("WidgetAccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на У вас нет действий для этого виджета.
        /// </summary>
        public static string WidgetAccessForbiddenInfo {
            get {
                return ResourceManager.GetString("WidgetAccessForbiddenInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Вы можете делиться своими виджетами с администраторами, выбрав Общий доступ.&lt;br&gt;Или установив вид Общедоступный при добавлении виджета. Общедоступные виджеты сперва появляются в рабочем пространстве Встроенные.&lt;br&gt;Изменение вида виджета с Стандартный на Общедоступный вручную возможно только для администраторов.&lt;br&gt;В этом режиме можно управлять пользователями, создавать группы доступа для Свои виджеты, а также предоставлять права.&lt;br&gt; группам в распределении прав..
        /// </summary>
        public static string WidgetAccessInfoMsg {
            get {
                return ResourceManager.GetString("WidgetAccessInfoMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Выкл.
        /// </summary>
        public static string WidgetAutosort {
            get {
                return ResourceManager.GetString("WidgetAutosort", resourceCulture);
            }
        }

        /// <summary>
        ///   Ищет локализованную строку, похожую на Баланс на дату.
        /// </summary>
        public static string WidgetBalanceChargedOn {
            get {
                return ResourceManager.GetString("WidgetBalanceChargedOn", resourceCulture);
            }
        }

        /// <summary>
        ///   Ищет локализованную строку, похожую на Текущий баланс.
        /// </summary>
        public static string WidgetBalanceCurrent {
            get {
                return ResourceManager.GetString("WidgetBalanceCurrent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на на.
        /// </summary>
        public static string WidgetBalanceOn {
            get {
                return ResourceManager.GetString("WidgetBalanceOn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Конфигурация.
        /// </summary>
        public static string WidgetConfiguration {
            get {
                return ResourceManager.GetString("WidgetConfiguration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Для данного параметра получении отчета некорректно.
        ///Скорее всего, заранее недостаточно данных.
        /// </summary>
        public static string WidgetErrorText {
            get {
                return ResourceManager.GetString("WidgetErrorText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ПДУ для.
        /// </summary>
        public static string WidgetPydFor {
            get {
                return ResourceManager.GetString("WidgetPydFor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Перетащите виджет, чтобы изменить его порядок в сетке.
        /// </summary>
        public static string WidgetReordering {
            get {
                return ResourceManager.GetString("WidgetReordering", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Для изменения размера воспользуйтесь кликом мыши и растянуть виджет.
        /// </summary>
        public static string WidgetResizeTitle {
            get {
                return ResourceManager.GetString("WidgetResizeTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на При получении настроек произошла ошибка.
        ///Пожалуйста,попробуйте еще раз или обратитесь в службу технической поддержки..
        /// </summary>
        public static string WidgetSettingsError {
            get {
                return ResourceManager.GetString("WidgetSettingsError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Название виджета.
        /// </summary>
        public static string WidgetTitle {
            get {
                return ResourceManager.GetString("WidgetTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Если оставить поле пустым, будет использоваться заголовок представления.
        /// </summary>
        public static string WidgetTitleAdvice {
            get {
                return ResourceManager.GetString("WidgetTitleAdvice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Идет обработка вашего запроса.
        ///Пожалуйста подождите..
        /// </summary>
        public static string WidgetTitlePlaceholder {
            get {
                return ResourceManager.GetString("WidgetTitlePlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Википедия.
        /// </summary>
        public static string Wikipedia {
            get {
                return ResourceManager.GetString("Wikipedia", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Без группировки.
        /// </summary>
        public static string WithoutGrouping {
            get {
                return ResourceManager.GetString("WithoutGrouping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Автоматически создавать абонентов.
        /// </summary>
        public static string WizardAutoCreateSubscribers {
            get {
                return ResourceManager.GetString("WizardAutoCreateSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на выбрано.
        /// </summary>
        public static string WizardGroupsCount {
            get {
                return ResourceManager.GetString("WizardGroupsCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///  Ищет локализованную строку, похожую на &lt;div class=&quot;alert alert-info&quot;&gt;
        ///  Как правило нужно включть опцию &lt;em&gt;&quot;Удалять записи при импорте&quot;&lt;/em&gt;, если устройство поддерживает такую возможность
        ///  Как настроить индивидуальный шаблон для устройства читайте в разделе&lt;p&gt;&lt;a href=&quot;/Settings/ScriptedImportAdmins&quot;&gt; Создание пользовательских шаблонов для загрузки&lt;/a&gt;.
        ///&lt;/div&gt;.
        /// </summary>
        public static string WizardImportDeviceMsg {
            get {
                return ResourceManager.GetString("WizardImportDeviceMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Создавать абонентов нужно самостоятельно.
        /// </summary>
        public static string WizardManualyCreateSubscribers {
            get {
                return ResourceManager.GetString("WizardManualyCreateSubscribers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Workorder.
        /// </summary>
        public static string WorkOrder {
            get {
                return ResourceManager.GetString("WorkOrder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Аннулирована.
        /// </summary>
        public static string WorkOrderCanceled {
            get {
                return ResourceManager.GetString("WorkOrderCanceled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Только задания в исполнении могут иметь подробное описание.
        /// </summary>
        public static string WorkOrderCanTakeOnlyInAction {
            get {
                return ResourceManager.GetString("WorkOrderCanTakeOnlyInAction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Вы можете взять только новые задания.
        /// </summary>
        public static string WorkOrderCanTakeOnlyNew {
            get {
                return ResourceManager.GetString("WorkOrderCanTakeOnlyNew", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Готово.
        /// </summary>
        public static string WorkOrderCompleted {
            get {
                return ResourceManager.GetString("WorkOrderCompleted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Завершенные.
        /// </summary>
        public static string WorkOrderCompletedType {
            get {
                return ResourceManager.GetString("WorkOrderCompletedType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на В работе.
        /// </summary>
        public static string WorkOrderInAction {
            get {
                return ResourceManager.GetString("WorkOrderInAction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Просроченные в работе.
        /// </summary>
        public static string WorkOrderInActionExpired {
            get {
                return ResourceManager.GetString("WorkOrderInActionExpired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Привязать.
        /// </summary>
        public static string WorkOrderLinked {
            get {
                return ResourceManager.GetString("WorkOrderLinked", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Список заданий.
        /// </summary>
        public static string WorkOrderList {
            get {
                return ResourceManager.GetString("WorkOrderList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Новые.
        /// </summary>
        public static string WorkOrderNew {
            get {
                return ResourceManager.GetString("WorkOrderNew", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Уведомлять администраторов.
        /// </summary>
        public static string WorkOrderNotifyAdmin {
            get {
                return ResourceManager.GetString("WorkOrderNotifyAdmin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Уведомлять других пользователей.
        /// </summary>
        public static string WorkOrderNotifyOther {
            get {
                return ResourceManager.GetString("WorkOrderNotifyOther", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Состояние.
        /// </summary>
        public static string WorkOrderState {
            get {
                return ResourceManager.GetString("WorkOrderState", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на В выполнении.
        /// </summary>
        public static string WorkOrderTaken {
            get {
                return ResourceManager.GetString("WorkOrderTaken", resourceCulture);
            }
        }


        /// <summary>
        ///   Ищет локализованную строку, похожую на Шаблоны заданий.
        /// </summary>
        public static string WorkOrderTemplates {
            get {
                return ResourceManager.GetString("WorkOrderTemplates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Время.
        /// </summary>
        public static string WorkOrderTime {
            get {
                return ResourceManager.GetString("WorkOrderTime", resourceCulture);
            }
        }

        /// <summary>
        ///   Ищет локализованную строку, похожую на С.
        /// </summary>
        public static string WorktimeBegin {
            get {
                return ResourceManager.GetString("WorktimeBegin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ЧЧ:мм.
        /// </summary>
        public static string WorktimeBeginPlaceholder {
            get {
                return ResourceManager.GetString("WorktimeBeginPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на По.
        /// </summary>
        public static string WorktimeEnd {
            get {
                return ResourceManager.GetString("WorktimeEnd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на ЧЧ:мм.
        /// </summary>
        public static string WorktimeEndPlaceholder {
            get {
                return ResourceManager.GetString("WorktimeEndPlaceholder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Уведомления.
        /// </summary>
        public static string WorktimeNotifrication {
            get {
                return ResourceManager.GetString("WorktimeNotifrication", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Дата не может быть в прошлом.
        /// </summary>
        public static string WrongDeadline {
            get {
                return ResourceManager.GetString("WrongDeadline", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Неверный пароль.
        /// </summary>
        public static string WrongPass {
            get {
                return ResourceManager.GetString("WrongPass", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Данное задание привязано к договору другого провайдера.
        /// </summary>
        public static string WrongProviderExtensionMsg {
            get {
                return ResourceManager.GetString("WrongProviderExtensionMsg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Невозможно взять в обработку данное задание.
        ///Пользователь отображаемый в графе исполнителя отсутствует в системе.
        ///Обратитесь к администратору..
        /// </summary>
        public static string WrongWorkOrderPerformer {
            get {
                return ResourceManager.GetString("WrongWorkOrderPerformer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Ищет локализованную строку, похожую на Невозможно завершить данное задание.
        ///Пользователь отображаемый в графе исполнителя отсутствует в системе.
        ///Обратитесь к администратору..
        /// </summary>
        public static string WrongWorkOrderPerformerComplete {
            get {
                return ResourceManager.GetString("WrongWorkOrderPerformerComplete", resourceCulture);
            }
        }
    }
}
