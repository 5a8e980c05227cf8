/*
 * Charges services to a set of subscribers chosen by the SQL query in the job's AbonentsListSQL.
 * It first reads every subscriber ID from the query's first column into a list. It then calls
 * WriteServices for each ID with the current time, checking for cancellation before each one. An
 * audit record is written before and after the run, and the task finishes with a message giving
 * the count and a completion event; Start and Stop follow the shared task lifecycle.
 */
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using System;
using System.Threading;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Shared.Extensions;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class ChargeServicesTask : ITariscopeTask
    {
        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }

        public TariscopeTaskState State { get; set; }

        public QuataRo.Tariscope.DAL.Job CurrentTask { get; set; }

        public CancellationTokenSource TokenSource { get; set; }        
        
        #region Interface implementation

        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        /// <summary>
        /// Sets MainService property value
        /// </summary>
        /// <param name="MainService">Main schduler service object <see cref="ISchedulerService"/></param>
        public void SetMainService(ISchedulerService MainService)
        {
            this.MainService = MainService;
        }

        /// <summary>
        /// Stats new task thread
        /// </summary>
        public void Start()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("running"));            
            State = TariscopeTaskState.Running;

            /// create cancellation token source
            TokenSource = new CancellationTokenSource();

            /// execute action in thread. pass cancellation token
            ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);
            
            State = TariscopeTaskState.Run;

        }

        /// <summary>
        /// Stops running thread
        /// </summary>
        public void Stop()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("stopping"));
            State = TariscopeTaskState.Stopping;
            if (TokenSource != null)
            {
                TokenSource.Cancel();
            }
            State = TariscopeTaskState.Stop;
        }
        #endregion

       
        private void TaskThreadMethod(object state)
        {
            try
            {
                // Task code here
                var ct = (CancellationToken) state;
                ct.ThrowIfCancellationRequested();

                int count = 0;                

                using SqlConnection cn = MSSQL.GetNewConnection(MainService.ConnectionString);
                Accounts accounts = new Accounts(cn);
                AuditInfoController AuditController = new AuditInfoController(cn);
                Abonents abonents = new Abonents(cn);
                StringExtension.TryAction(()=>
                {
                    // DateTime.Now.Date is midnight of today, so the text shows today's date with
                    // a zero time part, formatted by the current culture.
                    AuditController.Add(AuditEventTypeEnum.Other, String.Empty, $"Automatic charging services for date: {DateTime.Now.Date}");
                });

                List<int> AbonentIDs = new List<int>();
                // All IDs are collected and the reader is closed before any charging starts. The
                // charges use the same connection, and a connection cannot run other commands
                // while a reader is open on it unless MARS is enabled.
                using (SqlCommand abonentListCommand = abonents.GetCustomQuery(CurrentTask.AbonentsListSQL))
                {
                    using (SqlDataReader reader = abonentListCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ct.ThrowIfCancellationRequested();
                            // The first column must be an int. Any other type makes GetInt32
                            // throw, and the general catch reports that as a charging error.
                            AbonentIDs.Add(reader.GetInt32(0));
                        }
                    }
                }

                foreach (int abonentId in AbonentIDs)
                {
                    // A cancel stops before the next subscriber, but subscribers already charged
                    // stay charged. No completion audit record is written in that case.
                    ct.ThrowIfCancellationRequested();
                    // DateTime.Now is read anew for each subscriber, so one run can pass slightly
                    // different times.
                    accounts.WriteServices(abonentId, DateTime.Now);
                    count++;
                }
                StringExtension.TryAction(() =>
                {
                    AuditController.Add(AuditEventTypeEnum.Other, String.Empty, $"Automatic charge services complete");
                });
                // The count is the number of subscribers processed. For example, a query that
                // returns three IDs produces "Services charged for 3 subscribers".
                OnMessage?.Invoke(this, new TaskMessageEventArgs($"Services charged for { count } subscribers"));              
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));
            }
            catch (OperationCanceledException)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception error)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Error running service charging: " + error.Message, error));
            }
        }
    }
}
