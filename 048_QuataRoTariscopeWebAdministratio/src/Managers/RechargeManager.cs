/*
 * Runs a background re-tariffing of stored calls. Run builds a filter on device IDs and a period,
 * then queues Process on the thread pool, which reads the matching call IDs and calls TariffByID
 * for each in parallel, one connection per call. Progress counters, owner, start time and the
 * running and completed flags are static, so every instance reports on the same single job, while
 * the cancellation source belongs to the instance that called Run. Callers poll IsProcessRunning,
 * GetProcessed and GetTotal, and use IsMy to check who started the job.
 */
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers
{
    public class RechargeManager
    {
        private static bool IsCompleted = false;
        private static bool IsRunning = false;
        private static string Owner;
        private static DateTime StartTime;
        private static int Processed = 0;
        private static int Total = 0;
        private static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";
        /// <summary>
        /// This is per instance, so Cancel works only on the instance whose Run created it; on any
        /// other instance it is null.
        /// </summary>
        private CancellationTokenSource TokenSource = null;


        

        public void Run(string Devices, int Period, DateTime? From, DateTime? To, string Owner)
        {
            TokenSource = new CancellationTokenSource();
            // A value of -1 in both counters means the ID query has not finished; Process sets
            // real values once all IDs are read.
            Processed = -1;
            Total = -1;
            IsRunning = true;
            IsCompleted = false;

            RechargeManager.Owner = Owner;
            StartTime = DateTime.Now;
            ThreadPool.QueueUserWorkItem(Process, new CallsRechargeArguments
            {
                CMD = "select id from calls where " + GetFilterString(Devices, Period, From, To),
                Token = TokenSource.Token
            });
        }


        public void Cancel()
        {
            // The flags are cleared at once, before the worker sees the token; the worker clears
            // them again in its cancellation handler.
            IsCompleted = false;
            IsRunning = false;
            TokenSource.Cancel();
            TokenSource.Dispose();
            TokenSource = null;
        }

        public bool IsProcessRunning()
        {
            return IsRunning;
        }

        public bool IsMy(string Owner)
        {
            return RechargeManager.Owner == Owner;
        }

        public int GetProcessed()
        {
            return Processed;
        }
        
        public int GetTotal()
        {
            return Total;
        }

        /// <summary>
        /// Clears the completed flag, so IsProcessCompleted reports false until another run
        /// finishes.
        /// </summary>
        public void Compelte()
        {
            IsCompleted = false;
        }

        public bool IsProcessCompleted()
        {
            return IsCompleted;
        }

        public string GetStartTime()
        {
            // Uses the current culture's short date and time; after a successful run this is the
            // finish time, because Process overwrites StartTime.
            return StartTime.ToShortDateString() + " " + StartTime.ToShortTimeString();
        }


        private void Process(object state)
        {
            CallsRechargeArguments arg = state as CallsRechargeArguments;
            List<long> CallsIDs = new List<long>();
            try
            {
                using (SqlConnection db = TariscopeSettings.Connection.GetConnection())
                using (SqlCommand cmd = MSSQL.NewQuery(db, arg.CMD, 30))
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        // Cancellation is checked per row while IDs are read; Parallel.ForEach
                        // below checks the same token between items and throws
                        // OperationCanceledException.
                        arg.Token.ThrowIfCancellationRequested();
                        CallsIDs.Add(rd.GetInt64(0));
                    }
                }

                Total = CallsIDs.Count;
                Processed = 0;
                Logger.Status("Calls to recharge: " + CallsIDs.Count);

                // Each call is tariffed on its own connection because items run concurrently;
                // Interlocked keeps Processed exact across threads.
                Parallel.ForEach(CallsIDs, new ParallelOptions { CancellationToken = arg.Token, MaxDegreeOfParallelism = Environment.ProcessorCount }, (id) =>
                {


                    using (SqlConnection dc = TariscopeSettings.Connection.GetConnection())
                    {
                        new CallItems(dc).TariffByID(id);
                        Interlocked.Increment(ref Processed);
                    }
                });

                StartTime = DateTime.Now;
                IsCompleted = true;
                IsRunning = false;
            }
            catch (OperationCanceledException ex)
            {
                IsCompleted = false;
                IsRunning = false;
            }
            catch (Exception ex)
            {
                // Other failures are logged; IsCompleted stays false as set by Run, and Processed
                // keeps its partial count.
                Logger.Error("Background recharge error:");
                Logger.Exception(ex);
                IsRunning = false;
            }
        }
        

        private string GetFilterString(string Devices, int PeriodType, DateTime? From, DateTime? To)
        {
            // Devices is reduced to numeric IDs before it is placed in the IN list.
            string Where = "PbxId IN (" + SanitizeIDs(Devices) + ")";



            switch(PeriodType)
            {
                // Example: any day in March gives From 1 February 00:00:00 and To 1 March
                // 00:00:00; with <= a call stamped exactly at midnight on 1 March is included.
                case 1://Past calendar month
                    DateTime now = DateTime.Now;
                    DateTime past = DateTime.Now.AddMonths(-1);
                    From = new DateTime(past.Year, past.Month, 1);
                    To = new DateTime(now.Year, now.Month, 1);
                    Where += " AND CallDateTime >= '" + From.Value.ToString(DateTimeISOFormat) + "'" + 
                           " AND CallDateTime <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
                    break;
                // Either bound may be absent, leaving that side open; any other PeriodType adds no
                // date condition.
                case 2: //interval
                    if (From.HasValue)
                        Where += " AND CallDateTime >= '" + From.Value.ToString(DateTimeISOFormat) + "'";                
                    if (To.HasValue)
                        Where += " AND CallDateTime <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
                    break;
            }

            return Where;
        }

        private static string SanitizeIDs(string Devices)
        {
            if (string.IsNullOrEmpty(Devices))
                return Devices;

            // Entries are trimmed and kept only if they parse as long: " 5, x,12" becomes "5,12".
            // Null or empty input is returned unchanged.
            return string.Join(",", Devices.Split(',').Select(x => x.Trim()).Where(x => long.TryParse(x, out _)));
        }
    }
}
