using System;
using System.Net;
using System.Threading;
using QuataRo.Tariscope.WebAdministration.License.Events;
using QuataRo.Tariscope.WebAdministration.License.Models;

namespace QuataRo.Tariscope.WebAdministration.License.Core
{
    /// <summary>
    /// Polls the activation server for the key answering the last sent request. The timer is
    /// started by TariscopeLicenseController.StartActivationLookup and stopped when a key is
    /// stored or the attempts run out.
    /// </summary>
    static class ActivationLookuper
    {
        /// <summary>
        /// One hour of polling at the 100-second period the lookup is started with.
        /// </summary>
        private const int MAX_ATTEMPTS = 36;

        public static string RequestID { get; set; }

        public static int Attempts { get; set; }

        public static Timer Timer { get; } = new Timer(TimerElapsed, null, Timeout.Infinite, Timeout.Infinite);

        public static event ActivationEventHandler OnActivated;

        private static void TimerElapsed(object state)
        {
            Attempts++;
            if (Attempts > MAX_ATTEMPTS)
            {
                Timer.Change(Timeout.Infinite, Timeout.Infinite);
                Logger.Status($"Activation key not received for request: {RequestID}");
                return;
            }

            try
            {
                byte[] KeyContent;
                using (WebClient wc = new WebClient())
                {
                    KeyContent = wc.DownloadData(string.Format(WellKnownAttributes.DownloadAddress, RequestID));
                }

                if (KeyContent != null && KeyContent.Length > 0)
                {
                    // Stores the key and stops the timer; it is verified when the licence is read.
                    new TariscopeLicenseController(string.Empty).UploadKey(KeyContent);
                    OnActivated?.Invoke(null, new ActivationEventArgs());
                }
            }
            catch (Exception e)
            {
                // Not issued yet or not reachable: the next tick tries again.
                Logger.Debug($"Activation key lookup: {e.Message}");
            }
        }
    }
}
