using QuataRo.Tariscope.Parser;
/// <summary>
/// Возможные типы направлений вызова. 
/// </summary>
internal enum ParserAgatDirection
{
    /// <summary>
    /// "            " - не удалось распознать направление.
    /// </summary>
    Undefined = 0,

    /// <summary>
    /// "Внут        " - внутренний
    /// </summary>
    [FieldValue("Внут")]
    Internal = 1,

    /// <summary>
    /// "Мест        " = местный
    /// </summary>
    [FieldValue("Мест")]
    Local,

    /// <summary>
    /// "МГ          " - междугородный
    /// </summary>
    [FieldValue("МГ")]
    National,

    /// <summary>
    /// "МН          " - международный
    /// </summary>
    [FieldValue("МН")]
    International,

    /// <summary>
    /// "МЗ          " - местный, междугородный или международный по заказу
    /// </summary>
    [FieldValue("МЗ")]
    OrderedNationalOrInternational,

    /// <summary>
    /// "СсЭ         " - специальная служба "экстренный вызов"
    /// </summary>
    [FieldValue("СсЭ")]
    ExtraSpecialService,

    /// <summary>
    /// "СсБ         " - специальная служба "справочная"
    /// </summary>
    [FieldValue("СсБ")]
    FreeSpecialService,

    /// <summary>
    /// "СсП         " - специальная служба "платная междугородная"
    /// </summary>
    [FieldValue("СсП")]
    PaidSpecialService,

    // эти значения в доках не указаны, однако в записях есть
    [FieldValue("Нп0")]
    Dir0 = 9,
    /// <summary>
    /// The values from Dir0 onward are numbered explicitly from 9, so a member inserted above them
    /// does not shift their codes.
    /// </summary>
    [FieldValue("Нп1")]
    Dir1 = 10,
    [FieldValue("Нп2")]
    Dir2 = 11,
    [FieldValue("Нп3")]
    Dir3 = 12,
    [FieldValue("Нп4")]
    Dir4 = 13,
    [FieldValue("Нп5")]
    Dir5 = 14,
    [FieldValue("Нп6")]
    Dir6 = 15,
    [FieldValue("Нп7")]
    Dir7 = 16,
}
