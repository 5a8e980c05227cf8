namespace QuataRo.Fraud.Models.Enums
{
    public enum ServerType
    {
        /// <summary>
        /// Explicit values are fixed because they may be stored in settings; renumbering would
        /// change saved choices.
        /// </summary>
        MSSQL = 0,

        MySQL = 1,

        PostgreSQL = 2
    }

    public enum SourceType
    {
        Unknown = 0,
        Tariscope = 1
    }

    /// <summary>
    /// Without explicit values Week is 0 and Month is 1; inserting a member in between shifts
    /// stored numbers.
    /// </summary>
    public enum AnalyzationPeriod
    {
        Week,
        Month
    }

    /// <summary>
    /// Skip is 0, so an unset value means calls without an abonent are ignored, while the profile
    /// default is Alert.
    /// </summary>
    public enum NoAbonentAction
    {
        Skip,
        Alert
    }

    public enum NotificationType
    {
        /// <summary>
        /// Тип оповещения не задан
        /// </summary>
        Unknown = -1,

        /// <summary>
        /// Превышен лимит количества вызовов в сутки первым алгоритом
        /// </summary>
        FraudCount,

        /// <summary>
        /// Превышен суточный лимит по длительности разговоров первым алгоритмом
        /// </summary>
        FraudDuration,

        /// <summary>
        /// Подозрение на работу искусственного интеллекта первым алгоритмом
        /// </summary>
        FraudAI,

        /// <summary>
        /// Превышен лимит количества вызовов в сутки вторым алгоритмом
        /// </summary>
        AnomalyCount,

        /// <summary>
        /// Превышен лимит по длительности разговоров в сутки вторым алгоритмом
        /// </summary>
        AnomalyDuration,

        /// <summary>
        /// Обнаружен звонок без абонента. Перезапустите сервис после добавления
        /// абонента
        /// </summary>
        CallWithoutAbonent,

        /// <summary>
        /// Обнаружен вызов с неопределенным направлением. Добавьте или обновите
        /// префиксы в кэшевом файле и перезагрузите сервис. Кэшевый файл
        /// находится в разделе Logs
        /// </summary>
        UnknownDirection,

        /// <summary>
        /// Изменился характер вызовов абонента; записывается каждый раз
        /// </summary>
        ChangeOfCallingPattern,

        /// <summary>
        /// Вызов в направлении, которого нет в истории абонента
        /// </summary>
        CallToNewCountry,

        BLACK_LIST,
        DISTINCT_DID_NO,
        DISTINCT_DID_CAPACITY,
        DISTINCT_TELEPHONES_NO,
        DISTINCT_TELEPHONES_CAPACITY,
        AFTER_HOURS_CALLS
    }

}
