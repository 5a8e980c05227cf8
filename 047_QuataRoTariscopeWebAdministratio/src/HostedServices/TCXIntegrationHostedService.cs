/*
 * Runs the 3CX integration worker on a timer that reschedules itself, while the static Start and
 * Stop switch it on and off at run time. The constructor and Start read the integration settings,
 * which give the on flag and the interval in seconds, and build an IntegrationWorker on a new
 * connection. Each DoWork disarms the timer and, if IsOn, runs one round, logs how many calls had
 * their duration updated, and re-arms the timer as one-shot.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers;
using IntegrationSettings = QuataRo.Tariscope.WebAdministration.TCX.Integration.Models.Settings;

namespace QuataRo.Tariscope.WebAdministration.HostedServices
{
    public class TCXIntegrationHostedService : IHostedService, IDisposable
    {
        private static int REQUEST_INTERVAL = 600000;
        public static bool IsOn;

        private static Timer timer;
        private static IntegrationWorker worker;
        private static CancellationTokenSource CancellationToken;

        public TCXIntegrationHostedService()
        {
            IntegrationSettings Settings = SettingsManager.Load();

            IsOn = Settings.IsOn;

            // The interval is stored in milliseconds for Timer.Change: an UpdateIntervalSec of 600
            // gives 600000, the same as the initial value.
            REQUEST_INTERVAL = Settings.UpdateIntervalSec * 1000;

            worker = new IntegrationWorker(TariscopeSettings.Connection.GetConnection(), Settings);
        }

        /// <summary>
        /// Needs StartAsync to have created the timer first. A due time of 1 ms runs a round almost
        /// at once with the new settings.
        /// </summary>
        public static void Start()
        {
            Logger.Status("[3CX Integration] Running.");

            IsOn = true;

            IntegrationSettings Settings = SettingsManager.Load();

            worker = new IntegrationWorker(TariscopeSettings.Connection.GetConnection(), Settings);

            REQUEST_INTERVAL = Settings.UpdateIntervalSec * 1000;

            timer.Change(1, -1);
        }

        public static void Stop()
        {
            // Cancels the token of the round in progress, if there is one, and disarms the timer
            // so that no new round is scheduled.
            CancellationToken?.Cancel();

            Logger.Status("[3CX Integration] Stoped.");

            IsOn = false;

            timer.Change(-1, -1);
        }

        public Task StartAsync(CancellationToken cancellationToken)
        {
            // The first tick is immediate. After it, DoWork sets the schedule itself through
            // Change, so each round starts REQUEST_INTERVAL milliseconds after the previous one
            // ends.
            timer = new Timer(DoWork, null, TimeSpan.Zero, TimeSpan.FromSeconds(REQUEST_INTERVAL));

            if (IsOn)
            {
                Logger.Status("[3CX Integration] Running.");
            }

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
            worker?.Dispose();
        }

        private async void DoWork(object State)
        {
            try
            {
                timer.Change(-1, -1);
            }
            catch { }

            // When the service is switched off, the early return skips the re-arming in the
            // finally below, so the timer stays disarmed until Start is called.
            if (!IsOn)
            {
                return;
            }

            CancellationToken = new CancellationTokenSource();

            try
            {
                var Result = await worker.DoWork(CancellationToken.Token);

                Logger.Status(Result > 0 ? string.Format("[3CX Integration] Update duration for {0} calls.", Result) : "[3CX Integration] No calls to update duration.");
            }
            catch (Exception ex)
            {
                Logger.Status("[3CX Integration] Round not completed: " + ex.Message);
            }
            finally
            {
                timer.Change(REQUEST_INTERVAL, -1);
            }
        }
    }
}
