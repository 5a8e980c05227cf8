/*
 * Generates reports for a scheduled job and posts them through the scheduler service. Start queues
 * TaskThreadMethod on the thread pool. That worker builds a ReportService and fills it with
 * ReportRunData, either one report per slice of subscribers (ProcessSeparatedReports) or a single
 * report (ProcessSingleReport). It then drains the service batch by batch, posting each report and
 * registering the returned id against its subscribers. Subscriber ids reach each report through
 * the job's JSON variables, which AddAbonentId rewrites. The fields token, RS and
 * abonentPerReportCount are set by the worker before the builder methods read them, so those
 * methods only work when called from inside it.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Scheduler.Services;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Tariscope.DAL;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    internal class ReportTask : ITariscopeTask
    {
        /// <summary>
        /// Any variable whose key contains this text, in any case, counts as a subscriber-id slot;
        /// it is also the exact key used when a report has just one slot.
        /// </summary>
        private const string ABONENT_ID_KEY = "abonentid";

        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }
        public TariscopeTaskState State { get; set; }
        public Job CurrentTask { get; set; }
        public CancellationTokenSource TokenSource { get; set; }
        public List<string> Requests { get; set; }

        private CancellationToken token;
        private ReportService RS;
        /// <summary>
        /// Number of subscriber-id slots found in the job's variables; it decides how many
        /// subscribers share each separated report.
        /// </summary>
        private int abonentPerReportCount;

        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        #region ITariscopeTask Methods

        public void SetMainService(ISchedulerService MainService)
        {
            this.MainService = MainService;
        }

        public void Start()
        {
            State = TariscopeTaskState.Running;
            TokenSource = new CancellationTokenSource();
            // The token reaches the worker as its state argument. Start returns as soon as the
            // work item is queued, so Run means queued, not finished.
            ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);
            State = TariscopeTaskState.Run;
            OnMessage?.Invoke(this, new TaskMessageEventArgs("start"));
        }

        public void Stop()
        {
            State = TariscopeTaskState.Stopping;
            if (TokenSource != null)
                TokenSource.Cancel();
            State = TariscopeTaskState.Stop;

            // Every request still held is handed back to the scheduler service through PopReport
            // before the list is emptied, so Requests must be non-null when Stop runs.
            Requests.ForEach(request => MainService.PopReport(request));
            Requests.Clear();
        }
        #endregion

        internal void RiseOnMessage(string Message)
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs(Message));
        }

        #region Working methods

        /// <summary>
        /// Because this is async void, nothing goes back to the thread pool; every failure,
        /// including one after an await, has to be caught below and turned into an OnCompleted
        /// event.
        /// </summary>
        private async void TaskThreadMethod(object state) // What the task should do in a separate thread
        {
            try
            {
                #region settings of the task

                token = (CancellationToken)state;
                token.ThrowIfCancellationRequested();
                RS = new ReportService(this);

                var settings = new ReportPageSettings(CurrentTask.Tasks);

                var varsDict = new Dictionary<string, string>(JsonConvert.DeserializeObject<Dictionary<string, string>>(CurrentTask.Variables), StringComparer.OrdinalIgnoreCase);
                // ToLower makes the substring match ignore case, e.g. keys AbonentId_1 and
                // abonentid_2 give a count of 2.
                abonentPerReportCount = varsDict.Count(x => x.Key.ToLower().Contains(ABONENT_ID_KEY));

                if (CurrentTask.SeparateAbonents)
                    ProcessSeparatedReports(settings);
                else
                    ProcessSingleReport(settings);

                OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Reports to post: {RS.Count}"));
                #endregion

                // Cancellation is checked once per batch, so a batch that has started is posted in
                // full.
                while (RS.HasReports)
                {
                    token.ThrowIfCancellationRequested();

                    foreach (var pair in RS.GetBatch())
                    {
                        try
                        {
                            // pair.Key is the report to post and pair.Value holds the subscriber
                            // ids that share it. A failure on one report is only reported as a
                            // message, and the rest of the batch continues.
                            var reportId = await MainService.PostReport(pair.Key);
                            foreach (var subscriberId in pair.Value)
                                RS.AddReportRequest(reportId, subscriberId);
                        }
                        catch (Grpc.Core.RpcException ex)
                        {
                            OnMessage?.Invoke(this, new TaskMessageEventArgs($"Unable to post report to process: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}"));
                        }
                        catch (Exception ex)
                        {
                            OnMessage?.Invoke(this, new TaskMessageEventArgs("Unable to init report to post: " + ex.Message));
                        }
                    }

                    RS.Wait();
                }

                OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Reports generated, successful: {RS.Success}, unsuccessful: {RS.Fail}"));
                // Success needs at least one finished report and no failures: 3 and 0 give true, 0
                // and 0 give false, and 3 and 1 give false.
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(RS.Success > 0 && RS.Fail == 0));
            }
            catch (OperationCanceledException)
            {
                // Raised by ThrowIfCancellationRequested after Stop has cancelled the token.
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception ex)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Error running report: " + ex.Message, ex));
            }
        }

        /// <summary>
        /// Returns JsonVars with subscriber ids written into its id slots. With no slot, the
        /// variables come back unchanged apart from being serialised again.
        /// </summary>
        private string AddAbonentId(string JsonVars, IList<Int32> AbonentIds)
        {
            var jsonDict = new Dictionary<string, string>(JsonConvert.DeserializeObject<Dictionary<string, string>>(JsonVars), StringComparer.OrdinalIgnoreCase);
            var abonentIdPairs = jsonDict.Where(x => x.Key.ToLower().Contains(ABONENT_ID_KEY));

            if (abonentIdPairs.Count() == 1)
            {
                // First() throws on an empty list, so at least one id must be passed when there is
                // a single slot.
                var ai = AbonentIds.First().ToString();
                // The dictionary ignores case, so an existing key such as AbonentId is replaced
                // rather than added a second time.
                if (jsonDict.ContainsKey(ABONENT_ID_KEY))
                    jsonDict[ABONENT_ID_KEY] = ai;
                else
                    jsonDict.Add(ABONENT_ID_KEY, ai);
            }
            else if (abonentIdPairs.Count() > 1)
            {
                // Ids are written to numbered keys, one per id: [5, 9] gives abonentid_1 = 5 and
                // abonentid_2 = 9. Numbered slots beyond the length of the list keep their old
                // values.
                for (int i = 0; i < AbonentIds.Count; i++)
                {
                    var key = ABONENT_ID_KEY + "_" + (i + 1).ToString();
                    var ai = AbonentIds[i].ToString();
                    if (jsonDict.ContainsKey(key))
                        jsonDict[key] = ai;
                    else
                        jsonDict.Add(key, ai);
                }
            }

            return JsonConvert.SerializeObject(jsonDict);
        }

        /// <summary>
        /// Runs Filter as SQL and reads the first column of every row as an int. A query or read
        /// error is reported as a message, and any rows read before it are kept.
        /// </summary>
        private IEnumerable<Int32> GetAbonentsList(string Filter)
        {
            var abonents = new List<Int32>();
            try
            {
                using (var conn = MSSQL.GetNewConnection(MainService.ConnectionString))
                using (var cmd = MSSQL.NewQuery(conn, Filter))
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                        abonents.Add(r.GetInt32(0));
            }
            catch (Exception ex)
            {
                OnMessage?.Invoke(this, new TaskMessageEventArgs("Unable to get a subscribers list: " + ex.Message));
            }

            // Drops non-positive ids and duplicates, e.g. 4, 0, 4, 7 gives 4, 7. The result is
            // lazy, so callers materialise it.
            return abonents.Where(x => x > 0).Distinct();
        }

        private void ProcessSeparatedReports(ReportPageSettings settings)
        {
            var abonents = GetAbonentsList(CurrentTask.AbonentsListSQL).ToList();
            OnMessage?.Invoke(this, new TaskMessageEventArgs($"Fetched {abonents.Count} subscribers"));

            // Gives one report per subscriber when there is at most one slot, and otherwise the
            // ceiling of subscribers over slots: 7 subscribers with 3 slots give ceil(7/3) = 3
            // reports.
            int reportsCount = abonentPerReportCount <= 1 ? abonents.Count : (int)Math.Ceiling((double)abonents.Count / abonentPerReportCount);
            // Reports are built concurrently. Each iteration creates its own ReportRunData, and RS
            // is the only shared object.
            Parallel.For(0, reportsCount, i =>
            {
                #region report creation
                var r = new ReportRunData(settings, CurrentTask.ReportName, CurrentTask.Variables, CurrentTask.FilterText, CurrentTask.FilePath, "TariscopeScheduler");
                r.OutputFolder = PathHelper.ProcessTemplate(r.OutputFolder, false, "");

                int ti = i * abonentPerReportCount;
                // Slices the list by report index, and the last report takes the remainder. With 7
                // subscribers and 3 slots, i=0 takes 0..2, i=1 takes 3..5, and i=2 starts at 6 and
                // takes 1.
                var abonentIdCol = i == reportsCount - 1 ? abonents.GetRange(ti, abonents.Count - ti) : abonents.GetRange(ti, abonentPerReportCount);

                Logger.Status("Current report abonent ids: " + string.Join(',', abonentIdCol));

                // add current abonent id to parameters
                r.JsonVars = AddAbonentId(r.JsonVars, abonentIdCol);

                // A single-subscriber report names its file from the template using that
                // subscriber and the connection string. A multi-subscriber report passes the ids
                // joined by underscores, e.g. 5_9_12.
                if (abonentPerReportCount == 1)
                    r.SetOutputFileName(PathHelper.ProcessTemplate(CurrentTask.Filename, true, abonents[i], MainService.ConnectionString));
                else if (abonentPerReportCount > 1)
                    r.SetOutputFileName(PathHelper.ProcessTemplate(CurrentTask.Filename, true, string.Join('_', abonentIdCol)));
                #endregion

                // AddReportData is called from parallel iterations, so RS is locked. Every
                // subscriber in the slice is registered with the same ReportRunData.
                lock (RS)
                    for (int ii = 0; ii < abonentIdCol.Count; ii++)
                        RS.AddReportData(abonentIdCol[ii], r);
            });
        }

        /// <summary>
        /// Builds the single report used when subscribers are not separated. A positive
        /// LinkedAbonentId is used both in the file name and as the id written into the variables;
        /// otherwise the name template gets an empty value and the variables stay as configured.
        /// The report is registered under LinkedAbonentId even when that id is zero.
        /// </summary>
        private void ProcessSingleReport(ReportPageSettings settings)
        {
            var r = new ReportRunData(settings, CurrentTask.ReportName, CurrentTask.Variables, CurrentTask.FilterText, CurrentTask.FilePath, "TariscopeScheduler");
            r.OutputFolder = PathHelper.ProcessTemplate(r.OutputFolder, false, "");
            r.SetOutputFileName(CurrentTask.LinkedAbonentId > 0 ? PathHelper.ProcessTemplate(CurrentTask.Filename, true, CurrentTask.LinkedAbonentId, MainService.ConnectionString) : PathHelper.ProcessTemplate(CurrentTask.Filename, true, ""));

            if (CurrentTask.LinkedAbonentId > 0)
                r.JsonVars = AddAbonentId(r.JsonVars, Enumerable.Repeat(CurrentTask.LinkedAbonentId, 1).ToList());

            RS.AddReportData(CurrentTask.LinkedAbonentId, r);
        }
        #endregion
    }
}
