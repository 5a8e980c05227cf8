/// <summary>
/// Код (номер) поля записи в формате TCXCDR
/// </summary>
public enum TcxCdrFieldType
{
    /// <summary>
    /// Each member's number is its field's position in a record, so the order must follow the
    /// record layout.
    /// </summary>
    HistoryId = 0,
    CallId,
    Duration,
    TimeStart,
    TimeAnswered,
    TimeEnd,
    ReasonTerminated,
    FromNo,
    ToNo,
    FromDn,
    ToDn,
    DialNo,
    ReasonChanged,
    FinalNumber,
    FinalDn,
    BillCode,
    BillRate,
    BillCost,
    BillName,
    Chain,
    FromType,
    ToType,
    FinalType,
    FromDispName,
    ToDispName,
    FinalDispName,
}
