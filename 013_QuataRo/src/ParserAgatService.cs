using QuataRo.Tariscope.Parser;
/// <summary>
/// Типы служебных услуг. 
/// </summary>
internal enum ParserAgatService
{
    /// <summary>
    /// Служебный разговор
    /// </summary>
    [FieldValue("SERL")]
    SERL = 0,

    /// <summary>
    /// Вмешательство
    /// </summary>
    [FieldValue("INTR")]
    INTR,

    /// <summary>
    /// Прерывание (Monitor)
    /// </summary>
    [FieldValue("MTR")]
    MTR,

    /// <summary>
    /// Переадресация.
    /// </summary>
    [FieldValue("CFR")]
    CFR,

    /// <summary>
    /// Разговор через DISA.
    /// </summary>
    [FieldValue("DISA")]
    DISA,

    /// <summary>
    /// Разговор через IVR.
    /// </summary>
    [FieldValue("IVR")]
    IVR,

    /// <summary>
    /// Вызов голосового почтового ящика (VoiceMail).
    /// </summary>
    [FieldValue("VM")]
    VM,

    /// <summary>
    /// Автоматическое распределение звонков (Automatic Call Distribution).
    /// </summary>
    [FieldValue("ACD")]
    ACD,

    /// <summary>
    /// Выдержка посткомпетенции (AgentAfterBusinessFeatures).
    /// </summary>
    [FieldValue("ABF")]
    ABF,

    /// <summary>
    /// Соединение с радиостанцией.
    /// </summary>
    [FieldValue("RAD")]
    RAD,

    /// <summary>
    /// Соединение с радиостанцией (Line Monitor).
    /// </summary>
    [FieldValue("MNTR")]
    MNTR,

    /// <summary>
    /// Удержание вызова.
    /// </summary>
    [FieldValue("HOLD")]
    HOLD,

    /// <summary>
    /// This entry has no description; the text in FieldValue is the value matched in the record.
    /// </summary>
    [FieldValue("CLB")]
    CLB,

    [FieldValue("FCLB")]
    FCLB,

    [FieldValue("PARK")]
    PARK,

    /// <summary>
    /// Голосовая запись (VoiceRecording).
    /// </summary>
    [FieldValue("VREC")]
    VREC,

    /// <summary>
    /// Соединение с другими внутренними сетями.
    /// </summary>
    [FieldValue("NET")]
    NET
}
