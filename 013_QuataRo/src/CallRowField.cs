/// <summary>
/// Коды полей звонка, записанных в БД, для запросов.
/// </summary>
public enum CallRowField
{
    /// <summary>
    /// The members have no explicit values, so their numbers follow declaration order. Inserting or
    /// reordering members changes the codes used in queries.
    /// </summary>
    RecordNumber,
    callid,
    duration,
    starttime,
    answertime,
    endtime,
    from_no,
    to_no,
    group_no,
    line_no,
    is_answ,
    is_fail,
    is_compl,
    is_fromoutside,
    CallerID,
    DialedNumber,
    lastCallerID,
    lastDialedNum,
    mediaType,
    Rate,
    TotalCost,
    BillPrefix,
    BillRateName,
    GrpAnswDetail
}
