/*
 * Holds composite-format query templates whose numbered placeholders IntegrationWorker fills with
 * String.Format. The unprefixed templates run against the Tariscope SQL Server database, and the
 * TCX_ ones run against the PostgreSQL call log.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Helpers
{
    public static class SQLContainer
    {
        public const string GET_LAST_ID_BY_DATE = "select top 1 ParentCallID from Calls as C1 where (select count(ID) from Calls as C2 where C1.ParentCallID = C2.ParentCallID) > 1 and CallDateTime >= '{0}' and PBXID = {1} group by ParentCallID";
        /// <summary>
        /// Returns, in ascending order, each parent call ID above {0} that owns more than one call
        /// record, which lets the caller step past the last ID it handled.
        /// </summary>
        public const string GET_CALLS_TO_UPDATE = "select ParentCallID from Calls as C1 where (select count(ID) from Calls as C2 where C1.ParentCallID = C2.ParentCallID) > 1 and ParentCallID > {0} and PBXID = {1} group by ParentCallID order by ParentCallID";
        public const string GET_DATE_AND_CLID = "select top 1 CallDateTime, OriginalCLID, Terminator from viCalls where ParentCallId = {0} and PBXID = {1}";
        /// <summary>
        /// The to_timestamp pattern must match the worker's dd.MM.yyyy HH:mm:ss format. A
        /// participant matches only when its start or answer time equals that second exactly and
        /// its caller number equals either given form.
        /// </summary>
        public const string TCX_GET_CALL_ID = "select p.call_id from cl_participants as p join cl_party_info as i on i.id=p.info_id where ((p.start_time = to_timestamp('{0}',  'DD.MM.YYYY HH24:MI:SS')) or (p.answer_time = to_timestamp('{0}',  'DD.MM.YYYY HH24:MI:SS'))) and (i.caller_number = '{1}' or i.caller_number = '{2}') limit(1)";
        public const string TCX_GET_CALLS = "select p.start_time, p.answer_time, p.end_time, i.caller_number from cl_participants as p join cl_party_info as i on i.id=p.info_id where p.call_id={0} and p.answer_time is not null and p.answer_time <> p.end_time";
        public const string GET_CALL_CHAIN = "select ID, Terminator from viCalls where ParentCallID = {0} and PBXID = {1}";
        public const string UPDATE_CALL = "update Calls set CallSeconds = {0}, RingTimeSeconds = {1} where ID={2}";
        public const string GET_PBX_SETTINGS = "select LongDistanceCode, InternationalCode, CountryCode, RegionalCode from PBXs where ID = {0}";
    }
}
