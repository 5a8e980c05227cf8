/*
 * Copies measured talk and ring seconds from the TCX PostgreSQL call log into matching Tariscope
 * SQL Server call records. DoWork refreshes dialing codes from the PBX row, picks a starting
 * parent call ID, then repeatedly fetches the next batch of parent IDs above it. For each parent
 * it reads the date and caller ID, finds the TCX call, pairs its legs with the Tariscope chain by
 * extension and updates each record. Progress lives in the shared Settings object and is saved
 * after each batch, so a later run resumes after the last updated parent.
 */
using Microsoft.Data.SqlClient;
using Npgsql;
using QuataRo.Tariscope.WebAdministration.TCX.Integration;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Helpers;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers
{
    public class IntegrationWorker : IDisposable
    {
        private const string DT_FORMAT = "dd.MM.yyyy HH:mm:ss";
        private Settings settings;
        /// <summary>
        /// Command timeouts are static, so all workers share them and the most recently constructed
        /// worker sets them.
        /// </summary>
        private static int SqlInterval = 30;
        private static int PostgreInterval = 30;
        /// <summary>
        /// Commands execute on this connection without opening it, so it must be open before DoWork
        /// runs; Dispose closes it.
        /// </summary>
        private readonly SqlConnection cn;

        public IntegrationWorker(SqlConnection cn, Settings settings)
        {
            this.cn = cn;
            this.settings = settings;
            IntegrationWorker.SqlInterval = this.settings.SqlTimeoutSec;
            IntegrationWorker.PostgreInterval = this.settings.PostgreTimeoutSec;
        }

        #region WorkingCode

        public Task<int> DoWork(CancellationToken cancellationToken)
        {
            // The token only decides whether the task starts; nothing inside the loop checks it.
            return Task.Factory.StartNew(() => {
                // This call is outside the try, so a failing PBX query faults the returned task
                // instead of being logged.
                UpdatePBXSettings( ref settings);

                int cnt = 0;
                try {
                    long CurrentID = GetLastID();

                    var List = new List<long>();
                    // Each pass opens a fresh PostgreSQL connection, and the loop stops when the
                    // query above CurrentID returns no parents.
                    do {
                        using (var tcn = ConnectionManager.GetConnection(settings)) {
                            List = GetCallsToUpdate(CurrentID);
                            if (List.Count > 0) {
                                foreach (var i in List) {
                                    // Only a successful parent moves LastID, while CurrentID moves
                                    // past every parent, so a parent that fails after the last
                                    // success is tried again on a later run.
                                    if (UpdateCalls(i, tcn)) { 
                                        cnt++;
                                        settings.LastID = i;
                                    }
                                    CurrentID = i;
                                }
                                settings.Save();
                            }
                        }
                    } while (List.Count > 0);
                
                } catch (Exception ex) { 
                    Logger.Exception(ex);    
                }
                return cnt;
            }, cancellationToken);
        }

        public long GetLastID()
        {
            // A positive stored LastID wins; the default -1, or zero, falls back to the first
            // qualifying parent on or after LastIDDate.
            if (settings.LastID > 0)
            {
                return settings.LastID;
            }
            else
            {
                long rv = 0;
                try
                {
                    using (var cmd = NewSQLQuery(cn, String.Format(SQLContainer.GET_LAST_ID_BY_DATE, settings.LastIDDate, settings.PBXID)))
                    {
                        // With no rows, ExecuteScalar returns null and the unboxing cast throws;
                        // the catch turns that into 0, so processing starts from the lowest parent
                        // ID.
                        rv = (long)cmd.ExecuteScalar();
                    }
                }
                catch
                {
                    rv = 0;
                }
                return rv;
            }
        }

        public void UpdatePBXSettings(ref Settings settings)
        {
            using (var cmd = NewSQLQuery(cn, String.Format(SQLContainer.GET_PBX_SETTINGS, settings.PBXID)))
            {
                using (var rs = cmd.ExecuteReader())
                {
                    // Each field is overwritten per row, so with several rows the last row wins
                    // and with none the previous codes stay; a null column makes GetString throw.
                    while (rs.Read())
                    {
                        settings.LongDistanceCode = rs.GetString(0);
                        settings.InternationalCode = rs.GetString(1);
                        settings.CountryCode = rs.GetString(2);
                        settings.RegionCode = rs.GetString(3);
                    }
                }
            }
        }
 
        public List<long> GetCallsToUpdate(long LastID)
        {
            var rv = new List<long>();
            using (var cmd = NewSQLQuery(cn, String.Format(SQLContainer.GET_CALLS_TO_UPDATE, LastID, settings.PBXID)))
            {
                using (var rs = cmd.ExecuteReader())
                {
                    while (rs.Read())
                    {
                        rv.Add(rs.GetInt64(0));
                    }
                }
            }
            return rv;
        }

        public bool UpdateCalls(long CallID, NpgsqlConnection tcn)
        {
            // Now is only a placeholder: with no row, OriginalCLID stays empty and the method
            // returns false before the date is used.
            var CallDatetime = DateTime.Now;
            var OriginalCLID = String.Empty;
            var Terminator = String.Empty;
            using (var cmd = NewSQLQuery(cn, String.Format(SQLContainer.GET_DATE_AND_CLID, CallID, settings.PBXID)))
            {
                using (var rs = cmd.ExecuteReader())
                {
                    while (rs.Read())
                    {
                        CallDatetime = rs.GetDateTime(0);
                        OriginalCLID = rs.IsDBNull(1) ? String.Empty : rs.GetString(1);
                        Terminator = rs.IsDBNull(2) ? String.Empty : rs.GetString(2);
                    }
                }
            }
            // Both values are needed: the caller ID finds the TCX call and the terminator matches
            // its legs.
            if (String.IsNullOrWhiteSpace(OriginalCLID) || String.IsNullOrWhiteSpace(Terminator)) { return false; }

            // TimeDifferenceMinutes shifts the Tariscope time onto the TCX clock, so 14:00:00 with
            // -60 becomes 13:00:00.
            var tcx = GetTCXCalls(CallDatetime.AddMinutes(settings.TimeDifferenceMinutes), OriginalCLID, tcn);
            if (tcx.Count == 0) { return false; }
            var ts = GetTSCalls(CallID);
            var ids = LinkCalls(tcx, ts);
            // Updates are all or nothing: if any chain record found no leg, nothing is written and
            // the parent counts as failed.
            if (ids.Count != ts.Count) { return false; }
            foreach (var i in ids)
            {
                UpdateCall(i);
            }
            return true;
            
        }
        
        /// <summary>
        /// Tries the combined long-distance and international prefix first, then the long-distance
        /// prefix alone, which gets CountryCode put in front. The cut keeps the last character of
        /// the matched prefix, so with both codes "0" the value 00123 becomes 0123.
        /// </summary>
        public string FixCLID(string OriginalCLID)
        {
            if (OriginalCLID.StartsWith(settings.Codes))
            {
                return OriginalCLID.Substring(settings.Codes.Length - 1);
            }
            if (OriginalCLID.StartsWith(settings.LongDistanceCode))
            {
                return settings.CountryCode + OriginalCLID.Substring(settings.LongDistanceCode.Length -1);
            }
            return OriginalCLID;
        }

        public void UpdateCall(LinkedCalls data)
        {
            using (var cmd = NewSQLQuery(cn, String.Format(SQLContainer.UPDATE_CALL, data.Duration, data.Ring, data.ID)))
            {
                cmd.ExecuteNonQuery();
            }
        }

        public List<TSResponse> GetTSCalls(long CallID)
        {
            var rv = new List<TSResponse>();

            using (var cmd = NewSQLQuery(cn, String.Format(SQLContainer.GET_CALL_CHAIN, CallID, settings.PBXID)))
            {
                using (var rs = cmd.ExecuteReader())
                {
                    while (rs.Read())
                    {
                        rv.Add(new TSResponse(rs));
                    }
                }
            }
            return rv;
        }

        public List<TCXResponse> GetTCXCalls(DateTime CallDatetime, string OriginalCLID, NpgsqlConnection tcn)
        {
            var rv = new List<TCXResponse>();
            int CallID = 0;

            try
            {
                // The raw and the FixCLID form are both offered as caller number, each with single
                // quotes doubled before going into its quoted literal.
                using (var cmd = NewNpgsqlQuery(tcn, String.Format(SQLContainer.TCX_GET_CALL_ID, CallDatetime.ToString(DT_FORMAT), EscapeLiteral(OriginalCLID), EscapeLiteral(FixCLID(OriginalCLID)))))
                {
                    // A null scalar becomes 0, which skips the leg query and leaves the list
                    // empty.
                    CallID = (int)(cmd.ExecuteScalar() ?? 0);
                }
                if (CallID > 0)
                {
                    using (var tcmd = NewNpgsqlQuery(tcn, String.Format(SQLContainer.TCX_GET_CALLS, CallID)))
                    {
                        using (var trs = tcmd.ExecuteReader(CommandBehavior.Default))
                        {
                            while (trs.Read())
                            {
                                rv.Add(new TCXResponse(trs));
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                // Errors are logged as status and an empty list is returned, which UpdateCalls
                // treats as no match.
                Logger.Status(ex.Message);
            }
            return rv;
        }

        public List<LinkedCalls> LinkCalls(List<TCXResponse> tcx, List<TSResponse> ts)
        {
            var rv = new List<LinkedCalls>();
            foreach (var call in ts)
            {
                // Takes the first leg whose extension equals the terminator, then retries with
                // TerminatorPrefix cut from the terminator when that prefix is set and present.
                var match = tcx.FirstOrDefault(x => x.DN == call.Terminator);
                if (match == null && !String.IsNullOrEmpty(settings.TerminatorPrefix) && call.Terminator.StartsWith(settings.TerminatorPrefix)) { match = tcx.FirstOrDefault(x => x.DN == call.Terminator.Substring(settings.TerminatorPrefix.Length)); }
                if (match != null)
                {
                    // Seconds are truncated: start 10:00:00, answer 10:00:05 and end 10:01:35.7
                    // give Ring 5 and Duration 90.
                    rv.Add(new LinkedCalls { ID = call.ID, Duration = (int)match.CallDuration.TotalSeconds, Ring = (int)match.RingDuration.TotalSeconds });
                    // Removing the matched leg from the caller's list keeps one leg from serving
                    // two records.
                    tcx.Remove(match);
                }
            }
            return rv;
        }
        #endregion

        #region IDisposable

        public void Dispose()
        {
            if (cn != null) { 
                cn.Close();
                cn.Dispose();
            }
        }
        #endregion

        #region SQLManager

        public static SqlCommand NewSQLQuery(SqlConnection cn, String Text)
        {
            return new SqlCommand(Text, cn) { CommandTimeout = IntegrationWorker.SqlInterval };
        }

        public static NpgsqlCommand NewNpgsqlQuery(NpgsqlConnection cn, String Text)
        {
            return new NpgsqlCommand(Text, cn) { CommandTimeout = IntegrationWorker.PostgreInterval };
        }

        /// <summary>
        /// Doubles single quotes so a value stays inside its quoted SQL literal; null stays null.
        /// </summary>
        private static string EscapeLiteral(string value)
        {
            return value?.Replace("'", "''");
        }
        #endregion
    }
}
