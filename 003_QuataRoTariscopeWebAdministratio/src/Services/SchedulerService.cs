/*
 * Runs as a hosted service that registers with the central hub over gRPC, takes the database
 * connection string from the reply and then drives jobs stored in the database. Three one-shot
 * timers each disarm themselves on entry and re-arm on exit, so no callback overlaps itself: a
 * ping that also probes the database, a fetch of queued jobs, and a check for jobs to stop.
 * Started tasks live in ActiveTasks under a lock until their completion handler removes them,
 * stores the next run date and status, and mails the result. Tasks call back into the service to
 * send mail and to post and poll reports.
 */
using Grpc.Net.Client;
using Microsoft.Extensions.Hosting;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Exchange;
using QuataRo.Tariscope.WebAdministration.Scheduler.Extensions;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using DAL = QuataRo.Tariscope.DAL;
using Hub = QuataRo.Tariscope.WebAdministration.Server.Hub;
using Reporter = QuataRo.Tariscope.WebAdministration.Server.Reporter;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Services
{
    public class SchedulerService : IHostedService, IDisposable, ISchedulerService
    {
        /// <summary>
        /// Serves both as the ping and database probe period and as the delay between registration
        /// attempts.
        /// </summary>
        private const int RECONNECT_DATABASE_INTERVAL = 20000;

        /// <summary>
        /// Delay between queued-job fetches; the stop check uses half of it.
        /// </summary>
        private const int TASKS_FETCH_INTERVAL = 5000;

        private GrpcChannel Channel;

        private Timer PingTimer;
        private Timer TasksToRunTimer;
        private Timer TasksToStopTimer;

        /// <summary>
        /// Changed only by ConnectDatabase; the timer callbacks and completion handler skip
        /// database work while it is false.
        /// </summary>
        private bool IsDatabaseAvailable = false;

        /// <summary>
        /// Cleared after the first job fetch, whether or not that fetch reached the database, so
        /// jobs run at service start are looked for only once per service lifetime.
        /// </summary>
        private bool IsFirstIteration = true;

        /// <summary>
        /// Filled from the hub's registration reply; empty until RegisterOnServer succeeds.
        /// </summary>
        public string ConnectionString { get; set; }

        private Hub.Hub.HubClient HubClient { get; set; }

        private Reporter.Reporter.ReporterClient ReporterClient { get; set; }

        /// <summary>
        /// Shared by timer callbacks and task completion handlers on different threads; every
        /// access locks the list itself.
        /// </summary>
        private List<ITariscopeTask> ActiveTasks { get; set; }

        /// <summary>
        /// Order matters: the clients must exist before registering, registration loops until it
        /// succeeds and supplies the connection string that ConnectDatabase needs, and the timers
        /// are armed last. The job fetch fires at once, the stop check 2.5 s later and the ping
        /// after 20 s.
        /// </summary>
        public async Task StartAsync(CancellationToken cancellationToken)
        {
            this.ActiveTasks = new List<ITariscopeTask>();

            PingTimer = new Timer(PingTimerElapsed);
            TasksToRunTimer = new Timer(TasksToRunTimerElapsed);
            TasksToStopTimer = new Timer(TasksToStopTimerElapsed);

            InitClients();
            await RegisterOnServer();
            ConnectDatabase();

            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
            TasksToRunTimer.Change(0, Timeout.Infinite);
            TasksToStopTimer.Change(TASKS_FETCH_INTERVAL / 2, Timeout.Infinite);
        }

        /// <summary>
        /// Stops running tasks under the lock, closes the gRPC channel, then disarms the timers.
        /// </summary>
        public async Task StopAsync(CancellationToken cancellationToken)
        {
            // Остановка всех запущенных задач
            lock (ActiveTasks)
            {
                foreach (var t in ActiveTasks) t.Stop();
            }
            await Channel.ShutdownAsync();

            PingTimer?.Change(Timeout.Infinite, Timeout.Infinite);
            TasksToRunTimer?.Change(Timeout.Infinite, Timeout.Infinite);
            TasksToStopTimer?.Change(Timeout.Infinite, Timeout.Infinite);
        }

        public void Dispose()
        {
            Channel?.Dispose();

            PingTimer?.Dispose();
            TasksToRunTimer?.Dispose();
            TasksToStopTimer?.Dispose();
        }

        /// <summary>
        /// Plain email through the hub; a blank subject becomes "Tariscope". Failures are only
        /// logged, never thrown, so callers cannot tell whether the mail went out; RPC failures are
        /// logged at debug level.
        /// </summary>
        public async Task SendMessageAsync(string Address, bool IncludeDefaultAddress, string Subject, string Body)
        {
            if (string.IsNullOrWhiteSpace(Subject)) Subject = "Tariscope";
            try
            {
                var DmResponse = await HubClient.SendEmailAsync(new Hub.SendEmailReuest()
                {
                    Address = Address,
                    IncludeDefault = IncludeDefaultAddress,
                    Subject = Subject,
                    Body = Body
                });

                switch (DmResponse.ResultCase)
                {
                    case Hub.SendEmailResponse.ResultOneofCase.Success: break;
                    // For NotRegistered the handler re-registers before returning, but this email
                    // is not sent again.
                    case Hub.SendEmailResponse.ResultOneofCase.Error: await ErrorHandler(DmResponse.Error, "email"); break;
                    default: Logger.Error("Failed to send email due to error: internal error"); break;
                }
            }
            catch (Grpc.Core.RpcException e)
            {
                Logger.Debug($"Failed to send email: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Sends one attachment whose whole file is read into memory; only the file's extension is
        /// passed, not its name. A missing file lands in the general catch and is logged.
        /// </summary>
        public async Task SendMessageAsync(string Address, string Subject, string Body, string AttachmentFile)
        {
            if (string.IsNullOrWhiteSpace(Subject)) Subject = "Tariscope";
            try
            {
                var Content = new Hub.SendEmailWithAttachmentsReuest()
                {
                    Address = Address,
                    Subject = Subject,
                    Body = Body,
                };

                // The stream is disposed only after the read into the ByteString has finished.
                using (var AttachmentStream = File.OpenRead(AttachmentFile))
                    Content.Attachments.Add(new Hub.MailAttachments()
                    {
                        Extension = Path.GetExtension(AttachmentFile),
                        Content = await Google.Protobuf.ByteString.FromStreamAsync(AttachmentStream)
                    });

                var DmResponse = await HubClient.SendEmailWithAttachmentsAsync(Content);

                switch (DmResponse.ResultCase)
                {
                    case Hub.SendEmailResponse.ResultOneofCase.Success: break;
                    case Hub.SendEmailResponse.ResultOneofCase.Error: await ErrorHandler(DmResponse.Error, "email"); break;
                    default: Logger.Error("Failed to send email with attachment due to error: internal error"); break;
                }
            }
            catch (Grpc.Core.RpcException e)
            {
                Logger.Debug($"Failed to send email with attachment: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Serialises the run data to JSON and returns the reporter's id for it; unlike the mail
        /// methods, RPC errors propagate to the caller.
        /// </summary>
        public async Task<string> PostReport(ReportRunData data)
        {
            var result = await ReporterClient.PostReportAsync(new Reporter.ReportRunDataMessage() { ReportRunDataJson = JsonConvert.SerializeObject(data) });
            return result.Id;
        }

        public async Task<Reporter.ReportNotificationData> GetReportState(string ReportId)
        {
            return await ReporterClient.GetStateAsync(new Reporter.ReportIdMessage() { Id = ReportId });
        }

        /// <summary>
        /// Takes the same id that PostReport returned and GetReportState polls.
        /// </summary>
        public async Task PopReport(string ReportId)
        {
            await ReporterClient.PopReportAsync(new Reporter.ReportIdMessage() { Id = ReportId });
        }

        #region Private methods
        private void InitClients()
        {
            // One channel to the main server is shared by the hub and reporter clients.
            Channel = GrpcChannel.ForAddress(Program.MainUrl, new GrpcChannelOptions()
            {
                HttpHandler = new HttpClientHandler()
            });
            HubClient = new Hub.Hub.HubClient(Channel);
            ReporterClient = new Reporter.Reporter.ReporterClient(Channel);

        }

        /// <summary>
        /// Blocks until the hub reports Success, waiting RECONNECT_DATABASE_INTERVAL after every
        /// failed or erroring attempt.
        /// </summary>
        private async Task RegisterOnServer()
        {
            bool Connected = false;
            while (!Connected)
            {
                try
                {
                    var DmResponse = await HubClient.RegisterAsync(new Hub.RegisterRequest()
                    {
                        TariscopeService = new Hub.TariscopeService() { InstanceName = "TariscopeScheduler", ServiceType = Server.ServiceType.Scheduler }
                    });

                    switch (DmResponse.ResultCase)
                    {
                        case Hub.RegisterResponse.ResultOneofCase.Success:
                            ConnectionString = DmResponse.Success.ConnectionString;
                            Logger.Status("Scheduler registered");
                            Logger.Debug("Connection string received");
                            Connected = true;
                            break;
                        case Hub.RegisterResponse.ResultOneofCase.Error:
                            // ErrorHandler can call RegisterOnServer again, so this retry nests
                            // inside itself when the error is NotRegistered.
                            await ErrorHandler(DmResponse.Error, "register");
                            Connected = false;
                            break;
                        default:
                            Logger.Error("Failed to register the scheduler due to error: internal error");
                            Connected = false;
                            break;
                    }
                }
                catch (Grpc.Core.RpcException e)
                {
                    Logger.Debug($"Register scheduler error: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
                    Connected = false;
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                    Connected = false;
                }

                if (!Connected)
                {
                    Logger.Status("Unable to connect to register the scheduler, see messages above");
                    Logger.Status($"Try to register after {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    await Task.Delay(RECONNECT_DATABASE_INTERVAL);
                }
            }
        }

        /// <summary>
        /// Logs the hub error. NotRegistered re-registers and blocks until that succeeds;
        /// other values are ignored.
        /// </summary>
        private async Task ErrorHandler(Server.ErrorType Error, string EntryPoint)
        {
            switch (Error)
            {
                case Server.ErrorType.NotImplemented:
                    Logger.Error("Server method not implemented. Entry point: " + EntryPoint);
                    break;
                case Server.ErrorType.InvalidLicense:
                    Logger.Error("Invalid Tariscope license. Entry point: " + EntryPoint);
                    break;
                case Server.ErrorType.NotRegistered:
                    Logger.Error("Scheduler not registered. Entry point: " + EntryPoint + ". Try to register again");
                    await RegisterOnServer();
                    break;
            }
        }

        /// <summary>
        /// Creates a connection and disposes it at once as a probe; any exception counts as the
        /// database being down. Messages are logged only when the state changes, so a failure while
        /// already unavailable, including at first start, logs nothing.
        /// </summary>
        private void ConnectDatabase()
        {
            try
            {
                using (var conn = MSSQL.GetNewConnection(ConnectionString)) { }

                if (!IsDatabaseAvailable)
                {
                    Logger.Status("Database connection successful");
                    IsDatabaseAvailable = true;
                }
            }
            catch
            {
                if (IsDatabaseAvailable)
                {
                    Logger.Error($"Database connection fail, try reconnect every {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    IsDatabaseAvailable = false;
                }
            }
        }

        /// <summary>
        /// async void callback: the timer is disarmed first so a slow ping or a re-registration
        /// cannot overlap the next tick, and it is re-armed only after the database probe.
        /// </summary>
        private async void PingTimerElapsed(object state)
        {
            PingTimer.Change(Timeout.Infinite, Timeout.Infinite);

            try
            {
                var DmResponse = await HubClient.PingAsync(new Hub.PingRequest()
                {
                    InstanceName = "TariscopeScheduler"
                });

                switch (DmResponse.ResultCase)
                {
                    case Hub.PingResponse.ResultOneofCase.Success: break;
                    case Hub.PingResponse.ResultOneofCase.Error: await ErrorHandler(DmResponse.Error, "ping"); break;
                    default: Logger.Error("Failed to ping main server due to error: internal error"); break;
                }
            }
            catch (Grpc.Core.RpcException e)
            {
                Logger.Debug($"Failed to ping main server: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

            ConnectDatabase();
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        private void TasksToRunTimerElapsed(object state)
        {
            this.TasksToRunTimer.Change(Timeout.Infinite, Timeout.Infinite);

            if (this.IsDatabaseAvailable)
            {
                try
                {
                    using (var Conn = MSSQL.GetNewConnection(this.ConnectionString))
                    {
                        var Manager = DAL.Jobs.Instance(Conn);

                        // The first pass takes only jobs meant for service start; every later pass
                        // takes only the other periods.
                        var ToRun = Manager.GetQueuedJobs()
                            .Where(x => (IsFirstIteration && x.Period == DAL.JobPeriodEnum.OnServiceStart)
                                || (!IsFirstIteration && x.Period != DAL.JobPeriodEnum.OnServiceStart));
                        foreach (var d in ToRun)
                        {
                            // A job is started only when StartProcessing returns true for its id.
                            if (Manager.StartProcessing(d.ID))
                                StartTask(d);
                        }
                    }
                }
                catch (Exception e)
                {
                    Logger.Error("Tasks running error:");
                    Logger.Exception(e);
                }
            }
            else Logger.Error($"Unable to get a list of tasks. Database is unavailable.");

            IsFirstIteration = false;
            this.TasksToRunTimer.Change(TASKS_FETCH_INTERVAL, Timeout.Infinite);
        }

        /// <summary>
        /// Handlers are attached and the task is listed before Start, so a quick completion still
        /// finds it in ActiveTasks. A null from the factory means nothing is started or tracked.
        /// </summary>
        private void StartTask(DAL.Job d)
        {
            Logger.Info("Start task: " + d.Name);

            var iTask = Helpers.TariscopeTaskFactory.Create(d);
            if (iTask != null)
            {
                iTask.SetMainService(this);

                iTask.OnMessage += TsTaskOnMessage;
                iTask.OnCompleted += TsTaskOnCompleted;

                lock (ActiveTasks)
                {
                    ActiveTasks.Add(iTask);
                }

                iTask.Start();
            }
        }

        /// <summary>
        /// Copies the candidates under the lock and does the database reads outside it, so task
        /// completion is not held up by queries. Tasks in Run or Running state are stopped once the
        /// database no longer marks their job as Running.
        /// </summary>
        private void TasksToStopTimerElapsed(object state)
        {
            this.TasksToStopTimer.Change(Timeout.Infinite, Timeout.Infinite);

            if (this.IsDatabaseAvailable)
            {
                try
                {
                    var toStop = new List<ITariscopeTask>();
                    lock (ActiveTasks)
                    {
                        toStop.AddRange(ActiveTasks.Where(x => x.State == TariscopeTaskState.Run || x.State == TariscopeTaskState.Running));
                    }

                    if (toStop.Count > 0)
                    {
                        using (var Con = MSSQL.GetNewConnection(this.ConnectionString))
                        {
                            var Manager = DAL.Jobs.Instance(Con);

                            // The Where is lazy, so each job's Details call runs during the
                            // foreach while the connection is still open.
                            var ToStop = toStop.Where(x => Manager.Details(x.CurrentTask.ID).Status != DAL.JobStatusEnum.Running);
                            foreach (var t in ToStop)
                            {
                                Logger.Status("Stop task: " + t.CurrentTask.Name);
                                t.Stop();
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    Logger.Error("Tasks stopping error:");
                    Logger.Exception(e);
                }
            }
            else Logger.Error($"Unable to stop required tasks. Database is unavailable.");

            this.TasksToStopTimer.Change(TASKS_FETCH_INTERVAL / 2, Timeout.Infinite);
        }

        private void TsTaskOnMessage(object sender, TaskMessageEventArgs e)
        {
            var TS = sender as ITariscopeTask;
            Logger.Status("Message from task (" + TS.CurrentTask.Name + "): " + e.Message);
        }

        /// <summary>
        /// async void handler: an exception from the status update is logged below and not returned
        /// to the task.
        /// </summary>
        private async void TsTaskOnCompleted(object sender, TaskCompletedEventArgs e)
        {
            // Removes and disposes the task first, then derives and stores the next date;
            // CurrentTask is still read afterwards.
            var task = sender as ITariscopeTask;

            lock (ActiveTasks)
            {
                ActiveTasks.Remove(task);
                task.Dispose();
            }

            // A null next date, as for service-start jobs, is passed below with a false flag
            // alongside it.
            task.CurrentTask.NextDate = NextRunDate.Get(task.CurrentTask);

            try
            {
                if (this.IsDatabaseAvailable)
                {
                    using (var Conn = MSSQL.GetNewConnection(ConnectionString))
                    {
                        var Manager = DAL.Jobs.Instance(Conn);
                        Manager.SetStatus(task.CurrentTask.ID, DAL.JobStatusEnum.NotRunning, DateTime.Now, string.Empty, e.IsSuccess, task.CurrentTask.NextDate.HasValue, task.CurrentTask.NextDate);
                    }
                }
                else Logger.Error("Unable to update the task (" + task.CurrentTask.Name + ") status. Database is unavailable.");
            }
            catch (Exception ex)
            {
                Logger.Error("Tasks update status error:");
                Logger.Exception(ex);
            }

            // Successful Execute jobs send no mail; every failure and every other action type
            // does.
            if (!e.IsSuccess || task.CurrentTask.Action != DAL.ActionTypeEnum.Execute) await SendMessageAsync(task.CurrentTask.Email, task.CurrentTask.SendMail, task.CurrentTask.Subject, e.GetEmailBody(task.CurrentTask.Name));
            // The same body is always logged, whether or not it was mailed.
            Logger.Status(e.GetEmailBody(task.CurrentTask.Name));
        }
        #endregion // Private methods
    }
}
