/// <summary>
/// Кодировка окончания звонка.
/// </summary>
public enum Mediant1000TerminateReason
{
    /// <summary>
    /// The values are set explicitly from 0 to 8, so a numeric reason code casts straight to the
    /// matching member.
    /// </summary>
    GWAPP_NORMAL_CALL_CLEAR = 0,
    GWAPP_NO_ROUTE_TO_DESTINATION = 1,
    GWAPP_NO_ANSWER_FROM_USER_ALERTED = 2,
    GWAPP_USER_BUSY = 3,
    RELEASE_BECAUSE_TRUNK_DISCONNECTED = 4,
    GWAPP_UNASSIGNED_NUMBER = 5,
    GWAPP_NO_USER_RESPONDING = 6,
    GWAPP_NORMAL_UNSPECIFIED = 7,
    GWAPP_SERVICE_NOT_AVAILABLE = 8
}
