/*
 * Reads call records from the viCalls view for a date range, optionally narrowed by subscriber,
 * PBX and direction, and returns them as a list of Calls objects ready for display. GetCallsInfo
 * appends fixed SQL fragments to a base query, binds all four parameters whether or not their
 * filter is present, then maps each row. Numeric direction and type codes become words, the
 * timestamp is split into date and time strings, and the release cause becomes text through
 * GetTerminationReason. The class serves both as the row type and as the host of the query.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Calls
    {
        public long id { get; set; }
        public string fromabonent { get; set; }
        public string toabonent { get; set; }
        /// <summary>
        /// Filled by GetCallsInfo as day-month-year, such as 03-11-2024 style text with dashes.
        /// </summary>
        public string date { get; set; }
        /// <summary>
        /// Filled as 24-hour time with seconds, so a call at 2 PM shows hour 14.
        /// </summary>
        public string time { get; set; }
        public string calldirection { get; set; }
        public string calltype { get; set; }
        /// <summary>
        /// Whole seconds taken from the CallSeconds column.
        /// </summary>
        public int duration { get; set; }
        public decimal cost { get; set; }
        public string numberA { get; set; }
        public string numberB { get; set; }
        public string terminationreason { get; set; }
        /// <summary>
        /// Empty rather than null when the ToTelephone column is NULL; fromtelephone follows the
        /// same rule.
        /// </summary>
        public string totelephone { get; set; }
        public string fromtelephone { get; set; }

        /// <summary>
        /// Every string starts empty, and the reader never assigns null to one, because a string
        /// cast of a NULL column throws.
        /// </summary>
        public Calls()
        {
            id = 0;
            fromabonent = string.Empty;
            toabonent = string.Empty;
            date = string.Empty;
            time = string.Empty;
            calldirection = string.Empty;
            calltype = string.Empty;
            duration = 0;
            cost = 0;
            numberA = string.Empty;
            numberB = string.Empty;
            terminationreason = string.Empty;
            totelephone = string.Empty;
            fromtelephone = string.Empty;
        }
        /// <summary>
        /// A zero id or pbxid skips that filter. A null id or pbxid is not zero, so the filter is
        /// added and the parameter is bound to 0, which matches no rows unless 0 exists. A
        /// direction other than "in" or "out" returns every direction. Any database error is logged
        /// and rethrown.
        /// </summary>
        public List<Calls> GetCallsInfo(int? id, string direction, DateTime? fromdate, DateTime? todate, int? pbxid)
        {
            // One instance is filled per row, added, then replaced with a new one. Without that
            // replacement every list entry would be the same object holding the last row.
            Calls calls = new();
            List<Calls> calls_list = new();
            // BETWEEN includes both ends of the range. A null fromdate or todate is bound as
            // DBNull, and a comparison with NULL is never true, so no rows come back.
            StringBuilder sql_query = new StringBuilder("SELECT ID, CallDirection, CallType, CallDateTime, NumberA, NumberB, \r\n                                        CallSeconds, FromAbonent, ToAbonent, ReleaseCause, Cost,\r\n                                        FromTelephone, ToTelephone\r\n                                 FROM viCalls \r\n                                 WHERE CallDateTime BETWEEN @fromdate AND @todate");
            // Only fixed text is appended here, and every caller value reaches the server through
            // a parameter.
            if (id != 0)
            {
                sql_query.Append(" AND (FromAbonentID = @id OR ToAbonentID = @id)");
            }
            if (pbxid != 0)
            {
                sql_query.Append(" AND PBXID = @pbxid");
            }
            // The comparison is exact and case-sensitive, so "In" or null adds no direction
            // filter. The codes 2 and 3 match the Incoming and Outgoing cases of the switch below.
            if (direction == "in")
            {
                sql_query.Append(" AND CallDirection = 2");
            }
            if (direction == "out")
            {
                sql_query.Append(" AND CallDirection = 3");
            }
            string Query = sql_query.ToString();
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    SqlCommand command = MSSQL.NewQuery(connection, Query);
                    command.Parameters.AddWithValue("@fromdate", (object)fromdate ?? DBNull.Value);
                    command.Parameters.AddWithValue("@todate", (object)todate ?? DBNull.Value);
                    // This is bound even when the id filter was left out, and an unused parameter
                    // does not change the result.
                    command.Parameters.AddWithValue("@id", id ?? 0);
                    command.Parameters.AddWithValue("@pbxid", pbxid ?? 0);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The casts must match the column types exactly, because an unboxing
                            // cast does not convert. CallDirection is read as byte and CallType as
                            // short, and any mismatch throws. The error is then logged and
                            // rethrown.
                            calls.id = (long)reader["ID"];
                            switch ((byte)reader["CallDirection"])
                            {
                                case 1:
                                    calls.calldirection = "Internal"; break;
                                case 2:
                                    calls.calldirection = "Incoming"; break;
                                case 3:
                                    calls.calldirection = "Outgoing"; break;
                                default:
                                    calls.calldirection = "Unknown"; break;
                            }
                            // The type codes differ from the direction codes: 3 here means Local,
                            // while direction 3 means Outgoing.
                            switch ((short)reader["CallType"])
                            {
                                case 1:
                                    calls.calltype = "Internal"; break;
                                case 2:
                                    calls.calltype = "Incoming"; break;
                                case 3:
                                    calls.calltype = "Local"; break;
                                case 4:
                                    calls.calltype = "National"; break;
                                case 5:
                                    calls.calltype = "International"; break;
                                case 6:
                                    calls.calltype = "Mobile"; break;
                                default:
                                    calls.calltype = "Unknown"; break;
                            }
                            // Both strings come from this one value, so date and time always
                            // describe the same moment.
                            DateTime date = (DateTime)reader["CallDateTime"];
                            calls.date = date.ToString("dd-MM-yyyy");
                            calls.time = date.ToString("HH:mm:ss");
                            calls.numberA = (string)reader["NumberA"];
                            calls.numberB = (string)reader["NumberB"];
                            // CallSeconds must be an int column and Cost a decimal column, or
                            // these casts throw.
                            calls.duration = (int)reader["CallSeconds"];
                            calls.cost = (decimal)reader["Cost"];
                            calls.fromabonent = (string)reader["FromAbonent"];
                            calls.toabonent = (string)reader["ToAbonent"];
                            // The release cause must be a non-null int, and codes with no case
                            // below still yield text.
                            calls.terminationreason = GetTerminationReason((int)reader["ReleaseCause"]);
                            // Only the two telephone columns are checked for NULL. A NULL in any
                            // other column read here throws.
                            if (reader["ToTelephone"] != DBNull.Value)
                            {
                                calls.totelephone = (string)reader["ToTelephone"];
                            }
                            else
                            {
                                calls.totelephone = "";
                            }
                            if(reader["FromTelephone"] != DBNull.Value)
                            {
                                calls.fromtelephone = (string)reader["FromTelephone"];
                            }
                            else
                            {
                                calls.fromtelephone = "";
                            }
                            calls_list.Add(calls);
                            calls = new Calls();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("The next error occurred when receiving call information: " + ex);
                throw;
            }
            return calls_list;
        }
        /// <summary>
        /// Maps a numeric release cause to a fixed English description. For example, 17 gives "User
        /// busy", while 0, 8 or 25 fall to the default text.
        /// </summary>
        private string GetTerminationReason(int code)
        {
            string reason = string.Empty;
            // The cases cover 1 to 7, 16 to 22 and 26 to 31, and every other value reaches
            // default.
            switch (code)
            {
                case 1: reason = "Unallocated (unassigned) number"; break;
                case 2: reason = "No route to specified transit network (national use)"; break;
                case 3: reason = "No route to destination"; break;
                case 4: reason = "Send special information tone"; break;
                case 5: reason = "Misdialed trunk prefix (national use)"; break;
                case 6: reason = "Channel unacceptable"; break;
                case 7: reason = "Call awarded and being delivered in an established channel"; break;
                case 16: reason = "Normal call clearing"; break;
                case 17: reason = "User busy"; break;
                case 18: reason = "No user responding"; break;
                case 19: reason = "No answer from user (user alerted)"; break;
                case 20: reason = "Subscriber absent"; break;
                case 21: reason = "Call rejected"; break;
                case 22: reason = "Number changed"; break;
                case 26: reason = "Non-selected user clearing"; break;
                case 27: reason = "Destination out of order"; break;
                case 28: reason = "Invalid number format (address incomplete)"; break;
                case 29: reason = "Facility rejected"; break;
                case 30: reason = "Response to STATUS ENQUIRY"; break;
                case 31: reason = "Normal, unspecified"; break;
                default: reason = "The cause is unknown"; break;
            }
            return reason;
        }
    }
}
