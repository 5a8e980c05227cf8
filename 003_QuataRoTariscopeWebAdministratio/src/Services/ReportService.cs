/*
 * Tracks report requests for one ReportTask and, once they finish, stores or emails the generated
 * files. Callers register run data per abonent and request ids with their abonents, then call
 * GetBatch before Wait, since GetBatch creates the event that Wait blocks on. Wait starts a
 * one-shot timer whose callback asks MainService for each request's state. For requests that ended
 * as Completed or Failed, it uploads and/or mails the files and drops their data. The callback
 * re-arms the timer until no requests remain, then signals the event so Wait returns.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Scheduler.Tasks;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Services
{
    /// <summary>
    /// Работа со сформированными отчетами
    /// </summary>
    internal class ReportService
    {
        /// <summary>
        /// Delay in milliseconds before each poll of report states; Wait uses it for the first poll
        /// and TimerElapsed to re-arm.
        /// </summary>
        const int TIMER_INTERVAL = 20000;
        const int BATCH_SIZE = 5;

        /// <summary>
        /// Кол-во успешно сформированных отчетов
        /// </summary>
        public int Success;
        /// <summary>
        /// Кол-во неуспешно сформированных отчетов
        /// </summary>
        public int Fail;

        /// <summary>
        /// Replaced by every GetBatch call and set by TimerElapsed once Requests is empty.
        /// </summary>
        ManualResetEvent ResetEvent;

        //Данные отчетов
        readonly Dictionary<int, ReportRunData> Datas;
        /// <summary>
        /// Pending request ids, each listed once; an id stays until its state comes back Completed
        /// or Failed.
        /// </summary>
        readonly List<string> Requests;
        /// <summary>
        /// Maps a request id to the abonent ids whose run data it covers; Datas is looked up with
        /// these ids after the request finishes.
        /// </summary>
        readonly Dictionary<string, List<int>> Abonents;

        readonly ReportTask CurrentTask;
        /// <summary>
        /// Runs TimerElapsed on a thread-pool thread; it has no schedule until Wait or TimerElapsed
        /// calls Change.
        /// </summary>
        readonly Timer Timer;

        /// <summary>
        /// Есть ли сформированные отчеты
        /// </summary>
        public bool HasReports { get { return Datas.Count > 0; } }
        /// <summary>
        /// Кол-во сформированных отчетов
        /// </summary>
        public int Count { get { return Datas.Count; } }

        /// <summary>
        /// Создает сервис отчетов
        /// </summary>
        public ReportService(ReportTask CurrentTask)
        {
            this.CurrentTask = CurrentTask;
            this.Datas = new Dictionary<int, ReportRunData>();
            this.Requests = new List<string>();
            this.Abonents = new Dictionary<string, List<int>>();

            // The task gets this same list instance, so requests added or removed here are visible
            // through CurrentTask.Requests.
            CurrentTask.Requests = this.Requests;

            // With no due time or period given, the callback stays idle until Wait arms it.
            Timer = new System.Threading.Timer(TimerElapsed);
        }

        /// <summary>
        /// Получает данные отчетов сгруппированных согласно шаблону отчета
        /// </summary>
        public IEnumerable<KeyValuePair<ReportRunData, IEnumerable<int>>> GetBatch()
        {
            ResetEvent = new ManualResetEvent(false);

            // Abonents whose ReportRunData values are equal under the type's equality form one
            // group. For example, abonents 3 and 7 with equal run data give one entry mapping that
            // data to {3, 7}. Each value is a deferred Select over its group.
            return Datas
                .GroupBy(x => x.Value)
                .ToDictionary(x => x.Key, y => y.Select(z => z.Key));
        }

        /// <summary>
        /// Добавляет данные отчета
        /// </summary>
        /// <param name="AbonentId">Идентификатор абонента</param>
        /// <param name="RunData">Данные запуска отчета</param>
        public void AddReportData(int AbonentId, ReportRunData RunData)
        {
            // Dictionary.Add throws ArgumentException if this abonent already has run data, so an
            // abonent can appear only once until TimerElapsed removes it.
            Datas.Add(AbonentId, RunData);
        }
        /// <summary>
        /// Добавляет запрос на получение отчета
        /// </summary>
        /// <param name="RequestId">Идентификатор запроса</param>
        /// <param name="AbonentId">Идентификатор абонента</param>
        public void AddReportRequest(string RequestId, int AbonentId)
        {
            if (!Requests.Contains(RequestId))
                Requests.Add(RequestId);

            // Abonent ids are appended without a duplicate check, so the same id can appear twice
            // under one request.
            if (Abonents.ContainsKey(RequestId))
            {
                Abonents[RequestId].Add(AbonentId);
            }
            else
            {
                Abonents.Add(RequestId, new List<int> { AbonentId });
            }
        }

        /// <summary>
        /// Ожидает окончания формирования данных
        /// </summary>
        public void Wait()
        {
            // The period is Timeout.Infinite, so the timer fires once after 20 s (20000 ms). TimerElapsed
            // re-arms it when needed.
            Timer.Change(TIMER_INTERVAL, Timeout.Infinite);
            // Blocks the caller with no timeout until TimerElapsed finds no pending requests.
            WaitHandle.WaitAny(new[] { ResetEvent });
        }
        /// <summary>
        /// Declared async void, so Wait has no task to await; completion is reported only through
        /// ResetEvent. The try blocks below turn polling errors into messages.
        /// </summary>
        async void TimerElapsed(object state)
        {
            //Чтобы не было много обращений и порождение новых потоков пока обрабатываются
            Timer.Change(Timeout.Infinite, Timeout.Infinite);

            // Finished requests are gathered here and removed only after the loop, because
            // Requests is being enumerated.
            var ToRemove = new List<string>();

            foreach (string request in Requests)
            {
                try
                {
                    // States other than Completed and Failed leave the request pending for the
                    // next poll.
                    var result = await CurrentTask.MainService.GetReportState(request);
                    
                    switch (result.State)
                    {
                        case QuataRo.Tariscope.WebAdministration.Server.Reporter.ReportStateType.Completed:
                            {
                                ToRemove.Add(request);
                                // The counters are public fields changed on the timer thread, so
                                // they are incremented atomically.
                                Interlocked.Increment(ref Success);
                                await CurrentTask.MainService.PopReport(request);
                            }
                            break;

                        // A failed request still goes through the upload and mail steps below.
                        // SaveDocument and SendDocument only report a message when the output file
                        // does not exist.
                        case QuataRo.Tariscope.WebAdministration.Server.Reporter.ReportStateType.Failed:
                            {
                                ToRemove.Add(request);
                                Interlocked.Increment(ref Fail);
                                await CurrentTask.MainService.PopReport(request);
                            }
                            break;
                    }
                }
#pragma warning disable CA1031 // Do not catch general exception types
                catch (Grpc.Core.RpcException e)
                {
                    // After an RPC error the request stays in Requests and is queried again on the
                    // next tick.
                    CurrentTask.RiseOnMessage($"Unable to get a report status: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
                }
                catch (Exception e)
                {
                    CurrentTask.RiseOnMessage("Unable to get a report status: " + e.Message);
                }
#pragma warning restore CA1031 // Do not catch general exception types
            }

            foreach (string request in ToRemove)
            {
                var ids = Abonents[request];

                // Uploading and mailing are checked separately, so one request can be both stored
                // and sent.
                if (CurrentTask.CurrentTask.UploadDocument)
                {
                    foreach (int id in ids)
                    {
                        //Если он 0 - это отчет системы - его не сохраняем, только отправляем почту
                        if (id>0)
                            SaveDocument(id, Datas[id]);
                    }
                }

                if (CurrentTask.CurrentTask.SendMail)
                {
                    //Если 0 - формируем один общий для почтового ящика
                    if (ids.Contains(0))
                    {
                        // This reads the run data stored under abonent id 0 and sends it to the
                        // task's single Email address. That happens only when the request
                        // includes abonent id 0.
                        await SendDocument(Datas[0]);
                    }
                    else
                    {
                        foreach (int id in ids)
                        {
                            if (id > 0)
                                await SendDocument(id, Datas[id]);
                        }
                    }
                }

                //Done
                Requests.Remove(request);
                Abonents.Remove(request);
                // Clearing every id of the request, including 0, lets those abonents be added
                // again with AddReportData.
                foreach (int id in ids)
                    Datas.Remove(id);
            }

            // The timer is re-armed only after all awaits above, so polls do not overlap. With
            // nothing pending, the waiting caller is released.
            if (Requests.Count > 0)
                Timer.Change(TIMER_INTERVAL, Timeout.Infinite);
            else
                ResetEvent.Set();
        }

        /// <summary>
        /// Сохраняет отчет в систему, как загруженый документ
        /// </summary>
        private void SaveDocument(int id, ReportRunData data)
        {
            // A missing file is reported and skipped rather than thrown, so the loop in
            // TimerElapsed continues with the next abonent.
            if (File.Exists(data.GetSavePath))
            {
                try
                {
                    // Each call opens its own connection, and the using block disposes it.
                    using (SqlConnection cn = MSSQL.GetNewConnection(CurrentTask.MainService.ConnectionString))
                    {
                        var dal = AbonentDocuments.Instance(cn);
                        var type = dal.GetDefaultDocumentType();

                        var document = new AbonentDocument()
                        {
                            AbonentID = id,
                            CreateDate = DateTime.Now,
                            Name = data.OutputFile,
                            VisibleToAbonent = CurrentTask.CurrentTask.DocumentVisibility > 0,
                            DocumentType = type
                        };

                        // The record is added before its file content is uploaded under
                        // document.ID.
                        dal.Add(document);
                        dal.UploadBlob(document.ID, data.GetSavePath);
                    }
                }
                catch (Exception e)
                {
                    // Errors are only reported, so one abonent's failure does not stop the others.
                    CurrentTask.RiseOnMessage($"Unable to upload a report for abonent ({id}), error: {e.Message}");
                }
            }
            else
            {
                CurrentTask.RiseOnMessage($"Unable to upload a report for abonent ({id}) because file not found: '{data.GetSavePath}'");
            }
        }
        /// <summary>
        /// Отправляет отчет сообщением
        /// </summary>
        private async Task SendDocument(int id, ReportRunData data)
        {
            if (File.Exists(data.GetSavePath))
            {
                try
                {
                    using (SqlConnection cn = MSSQL.GetNewConnection(CurrentTask.MainService.ConnectionString))
                    {
                        // The abonent's details supply the recipient address.
                        var dal = QuataRo.Tariscope.DAL.Abonents.Instance(cn).Details(id);

                        // Blank or whitespace-only addresses are reported instead of sent.
                        if (!string.IsNullOrWhiteSpace(dal.EMail))
                            await CurrentTask.MainService.SendMessageAsync(dal.EMail, CurrentTask.CurrentTask.Subject, "Report: " + data.OutputFile, data.GetSavePath);
                        else
                            CurrentTask.RiseOnMessage($"Unable to send a report to abonent ({id}) because the abonent has no email");
                    }
                }
                catch (Exception e)
                {
                    CurrentTask.RiseOnMessage($"Unable to send a report to abonent ({id}), error: {e.Message}");
                }
            }
            else
            {
                CurrentTask.RiseOnMessage($"Unable to send a report to abonent ({id}) because file not found: '{data.GetSavePath}'");
            }
        }
        /// <summary>
        /// Отправляет отчет сообщением
        /// </summary>
        private async Task SendDocument(ReportRunData data)
        {
            if (File.Exists(data.GetSavePath))
            {
                try
                {
                    // The combined report goes to the task's own Email with the task's Subject,
                    // and the file is attached from its save path.
                    await CurrentTask.MainService.SendMessageAsync(CurrentTask.CurrentTask.Email, CurrentTask.CurrentTask.Subject, "Report: " + data.OutputFile, data.GetSavePath);
                }
                catch (Exception e)
                {
                    CurrentTask.RiseOnMessage($"Unable to send a report), error: {e.Message}");
                }
            }
            else
            {
                CurrentTask.RiseOnMessage($"Unable to send a report) because file not found: '{data.GetSavePath}'");
            }
        }
    }
}
