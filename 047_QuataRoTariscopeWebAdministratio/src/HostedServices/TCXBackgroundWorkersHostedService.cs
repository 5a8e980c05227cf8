/*
 * Runs the 3CX background workers every two seconds. LoadWorkers reads every PBX of type "3CX
 * Phone System" from the database and turns its XML configuration into up to three workers: call
 * rejecting, transfer correcting and call queue export. It can be called again to dispose the
 * current set and rebuild it. DoWork runs the workers one after another, awaiting each. lockObj
 * keeps a reload from disposing a worker between the membership check and the start of its DoWork.
 * The timer, flag, list and lock are static, so the public LoadWorkers acts on the same list the
 * timer uses.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using Microsoft.Extensions.Hosting;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TCX;
using QuataRo.Tariscope.WebAdministration.TCX.Interfaces;
using QuataRo.Tariscope.Parser;

namespace QuataRo.Tariscope.WebAdministration.HostedServices
{
    public class TCXBackgroundWorkersHostedService : IHostedService, IDisposable
    {
        /// <summary>
        /// Timer period in seconds, used with TimeSpan.FromSeconds.
        /// </summary>
        private const int REQUEST_INTERVAL = 2;

        private static Timer timer;
        /// <summary>
        /// Holds 1 while a DoWork round is in progress and 0 otherwise. It is set with
        /// Interlocked.Exchange, so two timer threads cannot both start a round.
        /// </summary>
        private static int running;
        private static readonly List<IBackgroundWorker> Workers;
        private static readonly object lockObj;

        static TCXBackgroundWorkersHostedService()
        {
            lockObj = new object();
            Workers = new List<IBackgroundWorker>();
        }

        /// <summary>
        /// Loading in the constructor means the workers exist before StartAsync fires the first
        /// tick at zero delay.
        /// </summary>
        public TCXBackgroundWorkersHostedService()
        {
            LoadWorkers();
        }

        public Task StartAsync(CancellationToken cancellationToken)
        {
            // Periodic timer; DoWork skips a tick that comes while the previous round is still
            // running.
            timer = new Timer(DoWork, null, TimeSpan.Zero, TimeSpan.FromSeconds(REQUEST_INTERVAL));

            return Task.CompletedTask;
        }

        public Task StopAsync(CancellationToken cancellationToken)
        {
            timer?.Change(Timeout.Infinite, 0);

            return Task.CompletedTask;
        }

        public void Dispose()
        {
            timer?.Dispose();
        }

        /// <summary>
        /// Disposing and clearing first means a reload replaces the set instead of adding to it.
        /// </summary>
        public static void LoadWorkers()
        {
            lock (lockObj)
            {
                if (Workers != null && Workers.Count > 0)
                {
                    foreach (var worker in Workers)
                    {
                        worker.Dispose();
                    }

                    Workers.Clear();
                }

                try
                {
                    using (SqlConnection sqlConnection = TariscopeSettings.Connection.GetConnection())
                    {
                        PBXs pbxs = PBXs.Instance(sqlConnection);
                        List<PBX> Pbxs = pbxs.Load();

                        foreach (PBX pbx in Pbxs)
                        {
                            if (pbx.PBXType == "3CX Phone System")
                            {
                                // An error while reading one PBX's configuration is swallowed, so
                                // the other PBXs still load. Workers already added for that PBX
                                // before the error stay in the list.
                                try
                                {
                                    TCXConfiguration configuration = new TCXConfiguration();
                                    configuration = Serializer.FromXml(configuration, pbxs.GetConfiguration(pbx.ID));

                                    if (configuration.MonitorActiveCalls)
                                    {
                                        // A call reject worker is created only when monitoring is
                                        // on and at least one of its actions is enabled. With
                                        // MonitorActiveCalls on but every flag off, none is added.
                                        if (configuration.DropBalanceLessThen || configuration.DropCostMoreThen || configuration.DropDurationMoreThen || configuration.DropNoAccessCode || configuration.DropDirections || configuration.SyncAbonentData || configuration.AutoCreateAbonents3CX)
                                        {
                                            Workers.Add(new CallRejectBackgroundWorker(pbx.ID, configuration));
                                        }
                                    }

                                    if (configuration.CorrectTransfresDirations)
                                    {
                                        Workers.Add(new TransferCorrectingBackgroundWorker(pbx.ID, configuration.RingTimeDelta));
                                    }

                                    if (configuration.ExportQueryInfo)
                                    {
                                        Workers.Add(new ExportCallQueuesBackgroundWorker(pbx.ID, configuration.ExportQueryInfoPeriod));
                                    }
                                }
                                catch { }
                            }
                        }
                    }
                }
                catch (OperationCanceledException) { }
                catch (Exception ex)
                {
                    Logger.Status("Load workers exception: " + ex.Message + ".");
                }

                // Nothing is logged when no worker was loaded.
                if (Workers.Count == 1)
                {
                    Logger.Status("1 worker loaded to process the calls from 3CX.");
                }
                else
                {
                    if (Workers.Count > 1)
                    {
                        Logger.Status(string.Format("{0} workers loaded to process the calls from 3CX.", Workers.Count));
                    }
                }
            }
        }

        /// <summary>
        /// async void: exceptions are caught and logged here. The loop runs over a copy of the list
        /// taken under lockObj, and skips a worker that LoadWorkers has disposed since. A tick that
        /// comes while a round is still running is skipped, so no worker runs twice at once.
        /// </summary>
        private async void DoWork(object State)
        {
            if (Interlocked.Exchange(ref running, 1) == 1)
            {
                return;
            }

            try
            {
                IBackgroundWorker[] workers;
                lock (lockObj)
                {
                    workers = Workers.ToArray();
                }

                foreach (var worker in workers)
                {
                    Task<int> Task;
                    // Only the start of the task is held under the lock. The await happens outside
                    // it, so a slow worker does not hold up LoadWorkers.
                    lock (lockObj)
                    {
                        if (!Workers.Contains(worker))
                        {
                            continue;
                        }

                        Task = worker.DoWork();
                    }

                    var Result = await Task;
                    // GetLogInformation turns the worker's integer result into a log line, and a
                    // blank line is not logged.
                    var Information = worker.GetLogInformation(Result);

                    if (!string.IsNullOrWhiteSpace(Information))
                    {
                        Logger.Status(Information);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            finally
            {
                // The flag is cleared in finally so that an exception does not leave it at 1 and
                // block every later round.
                running = 0;
            }
        }
    }
}
