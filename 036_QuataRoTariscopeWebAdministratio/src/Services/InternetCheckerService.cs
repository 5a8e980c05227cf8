/*
 * Hosted background check that records, in a static State, whether a site from the settings
 * answers; other services read State before network work. A one-shot timer runs the first check at
 * startup. It re-arms itself ten minutes after each check ends, so checks never overlap.
 */
using System;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.License.Enums;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.License.Services
{
	public class InternetCheckerService : IHostedService, IDisposable
	{
		/// <summary>
		/// Public because VersionCheckerService reuses it as its retry delay while a check is in
		/// progress.
		/// </summary>
		public const int REQUEST_TIMEOUT = 20000;
		private const int REQUEST_INTERVAL = 600000;
        private static Timer Timer;
        public static InternetState State { get; private set; }

        public Task StartAsync(CancellationToken cancellationToken)
        {
            State = InternetState.Pending;
            Timer = new Timer(TimerElapsed);
            Timer.Change(0, System.Threading.Timeout.Infinite);
			return Task.CompletedTask;
		}
		public Task StopAsync(CancellationToken cancellationToken)
		{
			Timer?.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
			return Task.CompletedTask;
		}
		public void Dispose()
		{
			Timer?.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
			Timer?.Dispose();
		}
        private void TimerElapsed(object state)
        {
            Timer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
            // Pending lasts only through the first check; later checks switch to Updating until
            // the request settles.
            if (State != InternetState.Pending)
            {
                State = InternetState.Updating;
            }
            var myHttpWebRequest = (HttpWebRequest)WebRequest.Create(TariscopeSettings.Links.Tariscope);
            // Redirects are not followed, so a 3xx reply counts as reachable. Only a 404 or any
            // exception, including the 20-second timeout, sets Offline.
            myHttpWebRequest.AllowAutoRedirect = false;
            myHttpWebRequest.Timeout = REQUEST_TIMEOUT;
            try
            {
                var response = (HttpWebResponse)myHttpWebRequest.GetResponse();
                State = response.StatusCode != HttpStatusCode.NotFound ? InternetState.Online : InternetState.Offline;
                response.Close();
            }
            catch
            {
                State = InternetState.Offline;
            }
            Timer.Change(REQUEST_INTERVAL, System.Threading.Timeout.Infinite);
        }
    }
}
