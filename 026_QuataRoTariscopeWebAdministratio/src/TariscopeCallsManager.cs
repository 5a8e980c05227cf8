/*
 * Reads and adjusts transferred-call records for one PBX in the billing database.
 * GetTransferedCallsToday finds the parent IDs of transfer legs newer than LastID, and GetBundle
 * loads the legs that share one parent. GetLastID gives the current highest record ID, which can
 * serve as a later LastID. UpdateCall rewrites the start time, duration and ring time of one
 * record. Each method opens its own database connection.
 */
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
    public class TariscopeCallsManager
    {
        /// <summary>
        /// Selects zero-duration records of RecType 2 within a time window and with IDs above
        /// LastID, grouped so that each parent ID appears once.
        /// </summary>
        private const string GET_TRANSFER_IDS_QUERY = "SELECT ParentCallID FROM viCalls WHERE PBXID = {0} AND RecType=2 and CallDateTime BETWEEN '{1}' AND '{2}' AND ID > {3} AND CallSeconds = 0 GROUP BY ParentCallID";
        private const string GET_TRANSFER_QUERY = "SELECT ID, CallDateTime, NumberA, NumberB FROM viCalls WHERE ParentCallID = {0}";
        private const string GET_MAX_ID_QUERY = "SELECT Max(ID) FROM viCalls";
        private const string UPDATE_TRANSFER_CALLS_QUERY = "UPDATE Calls SET CallDateTime = '{0}', CallSeconds = {1}, RingTimeSeconds = {2} WHERE ID = {3}";

        private readonly int DeviceID;
        private readonly long LastID;

        public TariscopeCallsManager(int DeviceID, long LastID)
        {
            this.DeviceID = DeviceID;
            this.LastID = LastID;
        }

        /// <summary>
        /// Gets information for calls trasferred today
        /// </summary>
        /// <returns>List of information</returns>
        public List<long> GetTransferedCallsToday()
        {
            List<long> IDs = new List<long>();

            // The window is the last 24 hours rather than the calendar day, so a run at 09:00
            // covers 09:00 the previous day up to now. Both dates are formatted as yyyyMMdd
            // HH:mm:ss for the query text.
            DateTime endOfDay = DateTime.Now;
            DateTime startOfDay = endOfDay.AddDays(-1);

            // A database error gives an empty or partial list instead of an exception.
            try
            {
                using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();
                using (SqlCommand cmd = MSSQL.NewQuery(cn, string.Format(GET_TRANSFER_IDS_QUERY, DeviceID, startOfDay.ToString("yyyyMMdd HH:mm:ss"), endOfDay.ToString("yyyyMMdd HH:mm:ss"), LastID)))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while(reader.Read())
                        {
                            IDs.Add(reader.GetInt64(0));
                        }
                    }
                }
            }
            catch 
            { 
            }

            return IDs;
        }

        public TransferCallsBundleModel GetBundle(long ID)
        {
            TransferCallsBundleModel bundle = new TransferCallsBundleModel();

            try
            {
                using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();
                using (SqlCommand cmd = MSSQL.NewQuery(cn, string.Format(GET_TRANSFER_QUERY, ID)))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            bundle.Calls.Add(new CallLiteModel(reader));
                        }
                    }
                }

                // CallLiteModel also serves as the comparer that orders the legs. On error, the
                // bundle keeps whatever rows were read.
                bundle.Calls.Sort(new CallLiteModel());
            }
            catch
            {
            }

            return bundle;
        }

        /// <summary>
        /// Reads Max(ID) from the call view. Unlike GetTransferedCallsToday and GetBundle, this
        /// method lets errors reach the caller.
        /// </summary>
        public long GetLastID()
        {
            using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();
            using (SqlCommand cmd = MSSQL.NewQuery(cn, GET_MAX_ID_QUERY))
            {
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        return reader.GetInt64(0);
                    }
                }
            }

            return 0;
        }

        /// <summary>
        /// Writes to the Calls table rather than the viCalls view used for reading, and returns
        /// true when at least one row changed.
        /// </summary>
        public bool UpdateCall(long ID, DateTime NewStartTime, int NewDuration, int RingTime)
        {
            using SqlConnection cn = Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection();
            using (SqlCommand cmd = MSSQL.NewQuery(cn, string.Format(UPDATE_TRANSFER_CALLS_QUERY, NewStartTime.ToString("yyyyMMdd HH:mm:ss"), NewDuration, RingTime, ID)))
            {
                return cmd.ExecuteNonQuery() > 0;
            }
        }
    }
}
