/// <summary>
/// Заголовочные поля Calls таблицы.
/// </summary>
public enum DetailsRowField
{
    /// <summary>
    /// Внутренний счётчик записей.
    /// </summary>
    DetailNum = 0,
    /// <summary>
    /// Уникальный идентификатор звонка.
    /// </summary>
    IdCallHistory,
    /// <summary>
    /// Родитель в случае цепочки.
    /// </summary>
    ParentDetail,
    /// <summary>
    /// Обрабатываемый номер.
    /// </summary>
    dest_dn,
    /// <summary>
    /// Обрабатываемый номер с учётом маршрутов.
    /// </summary>
    dest_num,
    /// <summary>
    /// Дата и время начала.
    /// </summary>
    StartTime,
    /// <summary>
    /// Длительность вызова.
    /// </summary>
    Dur,
    /// <summary>
    /// Время ответа.
    /// </summary>
    AnswerTime,
    /// <summary>
    /// Вызов трафика, если значение совпадает с шаблоном.
    /// </summary>
    Status,
    /// <summary>
    /// Код завершения.
    /// </summary>
    Is_Compl,
    /// <summary>
    /// Кодировка стыка к соединению.
    /// </summary>
    SpecDstType,
    /// <summary>
    /// Вызов трафика, если значение совпадает с шаблоном.
    /// </summary>
    is_tooutside,
}
