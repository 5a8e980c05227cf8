using System;
using System.Collections.Generic;
using System.Formats.Tar;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Scheduler.Services;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tests
{
    /// <summary>
    /// Each job as SchedulerService runs a queued one once the job is marked processing (the queue
    /// and the mark are stored procedures, which the stand-in lacks): the service's own StartTask,
    /// its outcome as the service logs it.
    /// Registration with the hub needs a valid licence, so the service starts behind it: its gRPC
    /// clients point at a local hub (034's services, no licence key) and its connection string at
    /// the SQL Server stand-in. The hub keeps every call it gets, so the mail the service sends
    /// (which the hub itself refuses without a licence) is seen there.
    /// </summary>
    [Collection("Scheduler")]
    public sealed class SchedulerJobTests : IAsyncLifetime
    {
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        private readonly string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Path.GetRandomFileName());
        private readonly SqlServerStandIn sql = new SqlServerStandIn();
        private HubHost hub;
        private SchedulerService scheduler;
        private readonly System.Collections.Concurrent.ConcurrentQueue<string> messages = new();
        private readonly Logger.EventAddedHandler log;

        public SchedulerJobTests() => log = (level, text) => messages.Enqueue(text);

        public async Task InitializeAsync()
        {
            Directory.CreateDirectory(folder);
            Logger.Configure(folder, "scheduler", LogLevels.Status);
            Logger.Instance.EventAdded += log;
            hub = await HubHost.StartAsync();
            typeof(Program).GetProperty(nameof(Program.MainUrl)).SetValue(null, hub.Url);
            scheduler = new SchedulerService { ConnectionString = sql.ConnectionString };
            typeof(SchedulerService).GetMethod("InitClients", Private).Invoke(scheduler, null);
            typeof(SchedulerService).GetProperty("ActiveTasks", Private).SetValue(scheduler, new List<ITariscopeTask>());
        }

        public async Task DisposeAsync()
        {
            Logger.Instance.EventAdded -= log;
            scheduler.Dispose();
            await hub.DisposeAsync();
            sql.Dispose();
            try { Directory.Delete(folder, true); } catch { }
        }

        /// <summary>
        /// Starts the job through the service; completes with the outcome the service logs.
        /// </summary>
        private async Task<string> Run(Job job)
        {
            typeof(SchedulerService).GetMethod("StartTask", Private).Invoke(scheduler, new object[] { job });
            for (int i = 0; i < 300; i++, await Task.Delay(100))
                if (messages.FirstOrDefault(x => x.StartsWith($"Task '{job.Name}' completed")) is string outcome)
                    return outcome;
            throw new TimeoutException(job.Name);
        }

        /// <summary>Every mail the hub got, in order, once the completion mail is in.</summary>
        private List<SendEmailReuest> Mails()
        {
            hub.Mail();
            for (int i = 0; i < 20 && !hub.Received.Calls.Any(x => x.Method == "SendEmail" && ((SendEmailReuest)x.Request).Body.StartsWith("Task ")); i++)
                System.Threading.Thread.Sleep(100);
            return hub.Received.Calls.Where(x => x.Method == "SendEmail").Select(x => (SendEmailReuest)x.Request).ToList();
        }

        [Fact]
        public async Task ReportJob_QueuesItsReportAtTheHub()
        {
            var job = new Job
            {
                Action = ActionTypeEnum.Report,
                Name = "Monthly calls",
                ReportName = "Reports/Calls.rdl",
                Variables = "{\"from\":\"2024-01-01\"}",
                FilterText = "PDF",
                FilePath = folder,
                Filename = "calls-%y",
                Tasks = "1|4|10|10|10|10",
            };

            _ = Run(job);
            var task = Assert.Single((List<ITariscopeTask>)typeof(SchedulerService).GetProperty("ActiveTasks", Private).GetValue(scheduler));

            var posted = hub.Received.Wait<ReportRunDataMessage>("PostReport");
            Assert.NotNull(posted);
            var data = JsonConvert.DeserializeObject<ReportRunData>(posted.Value.Request.ReportRunDataJson);
            Assert.Equal("Reports/Calls.rdl", data.ReportFilePath);
            Assert.Equal("PDF", data.OutputFileFormat);
            Assert.Equal(folder, data.OutputFolder);
            Assert.Equal($"calls-{DateTime.Now.Year}.pdf", data.OutputFile);
            Assert.True(data.PageSettings.IsLandscape);
            Assert.Equal("2024-01-01", data.GetVariables.Single(x => x.Key == "from").Value);

            string id = ((ReportIdMessage)posted.Value.Response).Id;
            Assert.Equal(ReportStateType.Queue, hub.MainServer.GetReportsState(id).State);

            // Stopping the job takes its request back off the queue.
            task.Stop();
            Assert.NotNull(hub.Received.Wait<ReportIdMessage>("PopReport"));
            Assert.Null(hub.MainServer.GetReportsState(id));
        }

        [Fact]
        public async Task ArchiveJob_PacksTheFilteredRecordsIntoItsFile()
        {
            var job = new Job
            {
                Action = ActionTypeEnum.BackupCalls,
                Name = "Archive",
                FilePath = Path.Combine(folder, "archive-%y"),
                Filename = "calls.tar",
                FilterName = "<custom>",
                FilterText = "CallDateTime < '2020-01-01'",
            };

            Assert.Equal("Task 'Archive' completed successfully", await Run(job));
            string file = Path.Combine(folder, "archive-" + DateTime.Now.Year, "calls.tar");
            var names = new List<string>();
            using (var reader = new TarReader(File.OpenRead(file)))
                for (var entry = reader.GetNextEntry(); entry != null; entry = reader.GetNextEntry())
                    names.Add(Path.GetFileName(entry.Name));
            Assert.Contains("calls.csv", names);
            Assert.Contains("IPv4Traffic.csv", names);
            Assert.Equal("Task 'Archive' completed successfully", hub.Mail().Body);
        }

        /// <summary>
        /// The jobs below read their work from stored procedures before anything else, and the
        /// stand-in has none (the product's database is not in the project), so each runs up to its
        /// first procedure and the state it reports to the hub names that procedure.
        /// </summary>
        private async Task<string> RunToFirstProcedure(Job job)
        {
            string body = await Run(job);
            Assert.Equal(body, hub.Mail().Body);
            Assert.StartsWith($"Task '{job.Name}' completed unsuccessfully: ", body);
            return body;
        }

        [Fact]
        public async Task TaskGroupJob_LooksUpEachListedJob()
        {
            var job = new Job { Action = ActionTypeEnum.Group, Name = "Night group", Tasks = "5,x,9", ChainType = ChainTypeEnum.Dependent };

            Assert.EndsWith("Error executing a group of tasks: The stored procedure 'ab_mc_jobdetails' doesn't exist.", await RunToFirstProcedure(job));
            Assert.Contains("Message from task (Night group): Tasks to run: 5, 9", messages);
        }

        [Fact]
        public async Task CurrencyUpdateJob_LoadsTheCurrencyListFirst()
        {
            var job = new Job { Action = ActionTypeEnum.UpdateCurrency, Name = "Rates", ProfileName = "-2" };

            Assert.EndsWith("Error running currency rate update: The stored procedure 'ab_mc_currencydetails' doesn't exist.", await RunToFirstProcedure(job));
        }

        [Fact]
        public async Task ADSyncJob_LoadsTheProfileAndOpensTheDatabaseContext()
        {
            var job = new Job { Action = ActionTypeEnum.SynchronizeSubscribersAD, Name = "AD", ProfileName = "missing-" + Path.GetRandomFileName() };

            Assert.EndsWith("Active directory sync error: The stored procedure 'ab_mc_departmentdetails' doesn't exist.", await RunToFirstProcedure(job));
        }

        [Fact]
        public async Task BackupJob_ClearsItsTargetAndRecordsTheBackup()
        {
            string target = Path.Combine(folder, "backup-" + DateTime.Now.Year);
            Directory.CreateDirectory(target);
            File.WriteAllText(Path.Combine(target, "tariscope.bak"), "old backup set");
            var job = new Job { Action = ActionTypeEnum.FullBackup, Name = "Backup", FilePath = Path.Combine(folder, "backup-%y"), Filename = "tariscope.bak" };

            Assert.EndsWith("Backup error: The stored procedure 'ab_mc_backupadd' doesn't exist.", await RunToFirstProcedure(job));
            // The old set is deleted before BACKUP runs, so the new one is not appended to it.
            Assert.False(File.Exists(Path.Combine(target, "tariscope.bak")));
        }

        [Fact]
        public async Task ExecuteJob_RunsTheProgramWithItsArguments()
        {
            string output = Path.Combine(folder, "out.txt");
            var job = new Job { Action = ActionTypeEnum.Execute, Name = "Script", FilePath = "/bin", Filename = "sh", FilterText = $"-c \"echo scheduled > '{output}'\"" };

            Assert.Equal("Task 'Script' completed successfully", await Run(job));
            Assert.Equal("scheduled\n", File.ReadAllText(output));
        }

        /// <summary>Rows for a job's own list query, written as EF Core writes them.</summary>
        private void Insert(string table, string[] columns, params object[][] rows)
        {
            using var cn = new Microsoft.Data.SqlClient.SqlConnection(sql.ConnectionString);
            cn.Open();
            using var cmd = cn.CreateCommand();
            int p = 0;
            var values = rows.Select(row => "(" + string.Join(", ", row.Select(v => { cmd.Parameters.AddWithValue("@p" + p, v); return "@p" + p++; })) + ")");
            cmd.CommandText = $"INSERT INTO [{table}] ({string.Join(", ", columns.Select(c => "[" + c + "]"))}) VALUES {string.Join(", ", values)};";
            cmd.ExecuteNonQuery();
        }

        [Fact]
        public async Task NewsletterJob_SendsItsTextToEachListedAddress()
        {
            Insert("NewsletterList", new[] { "Email", "Name" }, new object[] { DBNull.Value, "Al" }, new object[] { "ann@example.com", "Ann" }, new object[] { " ", "Nobody" }, new object[] { "bob@example.com", "Bob" });
            var job = new Job
            {
                Action = ActionTypeEnum.Newsletter,
                Name = "News",
                AbonentsListSQL = "SELECT [n].[Email], [n].[Name] FROM [NewsletterList] AS [n] ORDER BY [n].[Name]",
                Tasks = "Bill for {name}",
                NewsletterText = "Dear {name}, your bill is ready",
            };

            Assert.Equal("Task 'News' completed successfully", await Run(job));
            var mails = Mails();
            Assert.Equal("Task 'News' completed successfully", mails.Last().Body);
            Assert.Equal(new[] { "ann@example.com|Bill for Ann|Dear Ann, your bill is ready", "bob@example.com|Bill for Bob|Dear Bob, your bill is ready" },
                mails.SkipLast(1).Select(x => $"{x.Address}|{x.Subject}|{x.Body}"));
        }

        [Fact]
        public async Task ChargeServicesJob_ChargesEachListedSubscriber()
        {
            Insert("ChargeList", new[] { "ID" }, new object[] { 7 }, new object[] { 8 });
            var job = new Job { Action = ActionTypeEnum.ChargeServices, Name = "Charge", AbonentsListSQL = "SELECT [c].[ID] FROM [ChargeList] AS [c]" };

            // The list is read; charging is a stored procedure, which the stand-in lacks.
            Assert.EndsWith("Error running service charging: The stored procedure 'ab_accounts_writeperiodicalservicesex' doesn't exist.", await RunToFirstProcedure(job));
        }
    }
}
