/*
 * Reads and writes the state a silence watchdog keeps in SQL Server through one connection per
 * instance. Two dates are kept as properties via ab_getproperty and ab_saveproperty, stored as
 * DateTime.ToBinary longs. The PredictedSilenceToday table holds predicted silence values that can
 * be added, cleaned, counted and looked up for the current moment. The newest call in Calls gives
 * the seconds of silence so far, and errors are turned into notifications. Each query method
 * catches and logs its exceptions and returns a fallback (empty string, DateTime.MinValue,
 * float.MaxValue, false or an empty list), so callers never see a database failure.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DAL
{
    public class Watchdog
    {
        /// <summary>
        /// Property keys for the two dates; each Get/Set pair uses the same key, so a saved date
        /// reads back from it.
        /// </summary>
        private const string CONFIG_DATE = "AICONFIGWATCHDOGDATE";
        private const string CLAST_DATE = "AILASTWATCHDOGDATE";

        /// <summary>
        /// Every query on this instance runs on this connection; the SqlConnection overload keeps
        /// the caller's object itself.
        /// </summary>
        private readonly SqlConnection cn;

        public static Watchdog Instance(SqlConnection cn)
        {
            return new Watchdog(cn);
        }

        public static Watchdog Instance(string cn)
        {
            return new Watchdog(cn);
        }

        private Watchdog()
        {

        }

        private Watchdog(SqlConnection cn)
        {
            this.cn = cn;
        }

        private Watchdog(string cn)
        {
            // The connection is built from the string by MSSQL.GetConnection.
            this.cn = MSSQL.GetConnection(cn);
        }

        public string GetPBXName(int ID)
        {
            try
            {                
                using (var command = MSSQL.NewQuery(cn, $"select Name from PBXs where Id={ID}", 30))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        // The loop returns on the first row, so at most one Name is read; no row
                        // or an error gives string.Empty.
                        while (reader.Read())
                        {
                            return reader[0].ToString();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return string.Empty;
        }

        public DateTime GetConfigDate()
        {
            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_getproperty"))
                {
                    command.Parameters["@key"].Value = CONFIG_DATE;
                    // @value is seeded before execution and read back after it, so the procedure's
                    // result arrives in this parameter.
                    command.Parameters["@value"].Value = "0";

                    command.ExecuteNonQuery();

                    // The stored text is parsed as a long and passed to FromBinary, undoing
                    // SetConfigDate's ToBinary; text that is not a long makes Parse throw, and the
                    // catch returns MinValue.
                    return DateTime.FromBinary(long.Parse(command.Parameters["@value"].Value.ToString()));
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return DateTime.MinValue;
        }

        public void SetConfigDate(DateTime dt)
        {
            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_saveproperty"))
                {
                    command.Parameters["@key"].Value = CONFIG_DATE;
                    // ToBinary packs ticks with the DateTimeKind, so GetConfigDate restores the
                    // date with its kind.
                    command.Parameters["@value"].Value = dt.ToBinary();

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Same read as GetConfigDate, under the last-date key; MinValue on any failure.
        /// </summary>
        public DateTime GetLastDate()
        {
            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_getproperty"))
                {
                    command.Parameters["@key"].Value = CLAST_DATE;
                    command.Parameters["@value"].Value = "0";

                    command.ExecuteNonQuery();

                    return DateTime.FromBinary(long.Parse(command.Parameters["@value"].Value.ToString()));
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return DateTime.MinValue;
        }

        public void SetLastDate(DateTime dt)
        {
            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_saveproperty"))
                {
                    command.Parameters["@key"].Value = CLAST_DATE;
                    command.Parameters["@value"].Value = dt.ToBinary();

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        public List<int> GetPBXList()
        {
            // Rows added before a failure stay in the list, so an error mid-read returns a partial
            // list rather than an empty one.
            List<int> result = new List<int>();

            try
            {
                using (var command = MSSQL.NewQuery(cn, $"select ID from PBXs"))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(reader.GetInt32(0));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return result;
        }
        
        public void CleanOldPredictions()
        {
            try
            {
                // Deletes predictions dated at or before this moment one day ago; at 10:00 today,
                // rows up to 10:00 yesterday go, later ones stay.
                using (SqlCommand command = MSSQL.NewQuery(cn, $"delete from PredictedSilenceToday where RecDate <= '{DateTime.Now.AddDays(-1).ToISOString()}'"))
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);                
            }
        }

        public void CleanAllPredictions()
        {
            try
            {
                using (SqlCommand command = MSSQL.NewQuery(cn, $"delete from PredictedSilenceToday"))
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// PBXID defaults to -1 when no PBX is given.
        /// </summary>
        public void AddPrediction(int Silence, DateTime RecDate, int PBXID = -1)
        {
            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_mc_ai_addpredictedsilence"))
                {
                    command.Parameters["@silence"].Value = Silence;
                    command.Parameters["@date"].Value = RecDate;
                    command.Parameters["@pbxid"].Value = PBXID;

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        public float GetTimeSincelLastCall(int PBXID = -1)
        {            
            try
            {
                // Only PBXID > 0 filters by PBX; 0 and -1 both take the newest call of all PBXs.
                // "Newest" means highest ID, not latest CallDateTime.
                string query = PBXID > 0 ? $"select TOP 1 CallDateTime from Calls where PBXID={PBXID} ORDER BY ID DESC" : $"SELECT TOP 1 CallDateTime FROM Calls ORDER BY ID DESC";
                using (SqlCommand command = MSSQL.NewQuery(cn, query))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            if (reader.Read())
                            {
                                // Compared with local DateTime.Now; a call 90 seconds ago gives
                                // 90f. No calls or an error gives float.MaxValue.
                                var diff = DateTime.Now - reader.GetDateTime(0);
                                return (float)diff.TotalSeconds;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return float.MaxValue;
        }

        public float GetPredictedAtThisTime(int PBXID = -1)
        {
            try
            {
                // Picks the latest prediction whose RecDate is not after now, i.e. the one in
                // force: with rows at 09:00 and 10:00 and now 09:45, the 09:00 Silence is
                // returned. PBXID <= 0 searches every PBX.
                string query = PBXID > 0 ? 
                    $"select top 1 Silence from PredictedSilenceToday where PBXID = {PBXID} and '{DateTime.Now.ToISOString()}' >= RecDate order by RecDate desc":
                    $"select top 1 Silence from PredictedSilenceToday where '{DateTime.Now.ToISOString()}' >= RecDate order by RecDate desc";

                using (SqlCommand command = MSSQL.NewQuery(cn, query))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            if (reader.Read())
                            {
                                // The int Silence widens to float; with no matching row the method
                                // falls through to float.MaxValue.
                                return reader.GetInt32(0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return float.MaxValue;
        }

        /// <summary>
        /// A failed count returns false, so an error looks the same as an empty table.
        /// </summary>
        public bool IsExistPredicitons()
        {
            try
            {
                using (SqlCommand command = MSSQL.NewQuery(cn, $"select count(ID) from PredictedSilenceToday"))
                {
                    return ((int)command.ExecuteScalar()) > 0;
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return false;
        }

        /// <summary>
        /// True when some prediction is dated at or after dt.
        /// </summary>
        public bool IsExistPredicitons(DateTime dt)
        {
            try
            {
                using (SqlCommand command = MSSQL.NewQuery(cn, $"select count(ID) from PredictedSilenceToday where RecDate >= '{dt.ToISOString()}'"))
                {
                    return ((int)command.ExecuteScalar()) > 0;
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return false;
        }

        public void MakeNotifications(List<SilenceErrorNotification> Errors)
        {
            // An empty list returns before any database call, so no empty notification is written.
            if (Errors.Count == 0) return;

            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_mc_notificatioadd"))
                {
                    command.Parameters["@type"].Value = 2;
                    command.Parameters["@resolved"].Value = 0;
                    // The whole list is serialized as one JSON value, so all errors share a single
                    // notification row.
                    command.Parameters["@data"].Value = Newtonsoft.Json.JsonConvert.SerializeObject(Errors);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        public bool IsExistUnresolvedErrors()
        {
            try
            {
                using (var command = MSSQL.NewCommand(cn, "ab_mc_notificationexist"))
                {
                    // Same type and resolved values as MakeNotifications writes, so this finds
                    // those notifications while they remain unresolved.
                    command.Parameters["@type"].Value = 2;
                    command.Parameters["@resolved"].Value = 0;

                    // Convert.ToInt32 accepts whatever numeric type the procedure returns.
                    return Convert.ToInt32(command.ExecuteScalar()) > 0;
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return false;
        }
    }
}
