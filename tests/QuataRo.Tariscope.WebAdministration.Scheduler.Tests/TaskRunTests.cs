/*
 * Runs scheduler tasks directly, outside SchedulerService, for work that needs no database: the
 * external-program task on a Unix-like host, and the rate loader against a short-lived Kestrel
 * page. Completion is observed through each task's OnCompleted event, bridged into a
 * TaskCompletionSource so a test can await it with a timeout instead of sleeping.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Hosting.Server;
using Microsoft.AspNetCore.Hosting.Server.Features;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.DependencyInjection;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Exchange;
using QuataRo.Tariscope.WebAdministration.Scheduler.Tasks;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tests
{
    /// <summary>
    /// Tasks whose work needs no SQL Server: the external program job and the rate page reader.
    /// </summary>
    public class TaskRunTests
    {
        /// <summary>
        /// The program path is split into the job's FilePath (its directory) and Filename, and the
        /// arguments go in FilterText. Only the first completion reaches the source, because
        /// TrySetResult ignores any later one.
        /// </summary>
        private static ExecuteTask NewExecuteTask(string Program, string Arguments, TaskCompletionSource<TaskCompletedEventArgs> Completed)
        {
            var task = new ExecuteTask
            {
                CurrentTask = new Job { Action = ActionTypeEnum.Execute, FilePath = Path.GetDirectoryName(Program), Filename = Path.GetFileName(Program), FilterText = Arguments }
            };
            task.OnCompleted += (s, e) => Completed.TrySetResult(e);
            return task;
        }

        /// <summary>
        /// Looks in /usr/bin, then /bin. First throws InvalidOperationException when neither holds
        /// the file, so these tests need a Unix-like host.
        /// </summary>
        private static string Which(string name) =>
            new[] { "/usr/bin", "/bin" }.Select(x => Path.Combine(x, name)).First(File.Exists);

        [Fact]
        public async Task ExecuteJobCompletesWhenTheProgramExits()
        {
            var completed = new TaskCompletionSource<TaskCompletedEventArgs>();
            var task = NewExecuteTask(Which("true"), string.Empty, completed);

            task.Start();
            // Checked straight after Start, before completion is awaited below, so Run is the
            // state seen while the program may still be running.
            Assert.Equal(TariscopeTaskState.Run, task.State);

            var e = await completed.Task.WaitAsync(TimeSpan.FromSeconds(20));
            Assert.True(e.IsSuccess);
        }

        [Fact]
        public async Task ExecuteJobFailsForAMissingProgramAndIsCancelledByStop()
        {
            var missing = new TaskCompletionSource<TaskCompletedEventArgs>();
            // A path with no file behind it is reported through OnCompleted as a failure whose
            // message starts with "Executable file not found"; Start itself does not throw.
            NewExecuteTask("/nonexistent/program", string.Empty, missing).Start();
            var e = await missing.Task.WaitAsync(TimeSpan.FromSeconds(5));
            Assert.False(e.IsSuccess);
            Assert.StartsWith("Executable file not found", e.Message);

            var stopped = new TaskCompletionSource<TaskCompletedEventArgs>();
            // The source passed here is never awaited. The handler added below counts every
            // completion and keeps only a failed one.
            var running = NewExecuteTask(Which("sleep"), "30", new TaskCompletionSource<TaskCompletedEventArgs>());
            // The killed process's exit must not report in as a second, successful completion.
            int completions = 0;
            running.OnCompleted += (s, a) => { Interlocked.Increment(ref completions); if (!a.IsSuccess) stopped.TrySetResult(a); };
            running.Start();
            // Stop comes right after Start, while sleep 30 is still running, and must yield one
            // failed completion with the message "cancel" and the state Stop.
            running.Stop();

            e = await stopped.Task.WaitAsync(TimeSpan.FromSeconds(5));
            Assert.False(e.IsSuccess);
            Assert.Equal("cancel", e.Message);
            Assert.Equal(TariscopeTaskState.Stop, running.State);
            // The one-second wait gives a late completion from the killed process time to arrive;
            // if one came, the count would read 2.
            await Task.Delay(1000);
            Assert.Equal(1, completions);
        }

        [Fact]
        public async Task RateIsReadFromTheProfilePage()
        {
            var builder = WebApplication.CreateBuilder();
            // Port 0 lets the OS choose a free loopback port, and the bound address is read back
            // from IServerAddressesFeature once the app has started.
            builder.WebHost.ConfigureKestrel(k => k.Listen(IPAddress.Loopback, 0));
            await using var app = builder.Build();
            app.MapGet("/rates", () => "<tr><td>EUR</td><td>44,10</td></tr><tr><td>USD</td><td>41,25</td></tr>");
            await app.StartAsync();
            string address = app.Services.GetRequiredService<IServer>().Features.Get<IServerAddressesFeature>().Addresses.First();

            // Worked example on the page above: after "USD", the text between the next "<td>" and
            // "</td>" is "41,25". With "," as the decimal character and factor 1, the expected
            // rate is 41.25.
            var item = new CurrencyItem
            {
                Url = address + "/rates",
                CurrencyCode = "USD",
                Startkey1 = "USD",
                Startkey2 = "<td>",
                EndKey = "</td>",
                FloatingPointChar = ",",
                Factor = 1
            };

            Assert.Equal(41.25m, RateLoader.LoadValue(item, new CurrencyConfiguration()));

            // When the start key does not occur on the page, the loader returns 0 rather than
            // throwing.
            item.Startkey1 = "GBP";
            Assert.Equal(0m, RateLoader.LoadValue(item, new CurrencyConfiguration()));

            await app.StopAsync();
        }
    }
}
