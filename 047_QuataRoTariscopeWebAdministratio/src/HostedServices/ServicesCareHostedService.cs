/*
 * Keeps a persisted list of service names and, every five minutes, asks KestrelLauncher to look
 * after each one. The list is loaded from a JSON file at start, falling back to the reporter and
 * scheduler defaults, and the file is rewritten whenever AddService or RemoveService changes the
 * list. StartAsync also starts or stops the reporter and scheduler once, according to the startup
 * settings. The same flags make each timer round skip either service while it is turned off. The
 * list, timer and launcher are static, so the static members share state with the hosted instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Hosting;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.HostedServices
{
    public class ServicesCareHostedService : IHostedService, IDisposable
    {
        /// <summary>
        /// Five minutes in milliseconds, used as a one-shot due time that each round re-arms.
        /// </summary>
        private const int REQUEST_INTERVAL = 300000;
        /// <summary>
        /// Keeps AddService, RemoveService and the timer round from touching ServicesToCare at the
        /// same time.
        /// </summary>
        private static readonly object LockObj = new object();
        private static Timer Timer;
        private static KestrelLauncher kestrelLauncher;
        private static List<string> ServicesToCare;

        public ServicesCareHostedService(KestrelLauncher kestrelLauncher)
        {
            ServicesCareHostedService.kestrelLauncher = kestrelLauncher;
        }

        /// <summary>
        /// Relies on StartAsync having loaded ServicesToCare first. Adding a name that is already
        /// present does nothing and skips the file write.
        /// </summary>
        public static void AddService(string Name)
        {
            lock (LockObj)
            {
                if (!ServicesToCare.Contains(Name))
                {
                    ServicesToCare.Add(Name);
                    SaveServices();
                }
            }
        }

        public static void RemoveService(string Name)
        {
            lock (LockObj)
            {
                if (ServicesToCare.Contains(Name))
                {
                    ServicesToCare.Remove(Name);
                    SaveServices();
                }
            }
        }

        public Task StartAsync(CancellationToken cancellationToken)
        {
            LoadServices();

            // The timer is created without a due time and then armed as one-shot, so TimerElapsed
            // decides when the next round starts.
            Timer = new Timer(TimerElapsed);
            Timer.Change(REQUEST_INTERVAL, -1);

            if (TariscopeSettings.Server.StartupServices.Reporter)
            {
                kestrelLauncher.RunReporter();
            }
            else
            {
                kestrelLauncher.StopReporter();
            }

            if (TariscopeSettings.Server.StartupServices.Scheduler)
            {
                kestrelLauncher.RunScheduler();
            }
            else
            {
                kestrelLauncher.StopScheduler();
            }

            return Task.CompletedTask;
        }

        public Task StopAsync(CancellationToken cancellationToken)
        {
            Timer?.Change(-1, -1);

            return Task.CompletedTask;
        }

        public void Dispose()
        {
            Timer?.Change(-1, -1);
            Timer?.Dispose();
        }

        /// <summary>
        /// A file that cannot be read or parsed, or that yields null, ends in the catch and uses
        /// the defaults without rewriting the file. An empty list also falls back to the defaults.
        /// </summary>
        private void LoadServices()
        {
            try
            {
                if (File.Exists(TariscopeSettings.Configurations.ServiceCareConfigPath))
                {
                    List<string> Services = JsonConvert.DeserializeObject<List<string>>(File.ReadAllText(TariscopeSettings.Configurations.ServiceCareConfigPath));

                    ServicesToCare = Services.Count > 0 ? Services : GetDefaultServicesToCare();
                }
                else
                {
                    ServicesToCare = GetDefaultServicesToCare();

                    SaveServices();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);

                ServicesToCare = GetDefaultServicesToCare();
            }
        }

        private List<string> GetDefaultServicesToCare()
        {
            return new List<string>()
            {
                "TS.REPORTER",
                "TS.SCHEDULER"
            };
        }

        private static void SaveServices()
        {
            try
            {
                if (File.Exists(TariscopeSettings.Configurations.ServiceCareConfigPath))
                {
                    File.Delete(TariscopeSettings.Configurations.ServiceCareConfigPath);
                }

                File.WriteAllText(TariscopeSettings.Configurations.ServiceCareConfigPath, JsonConvert.SerializeObject(ServicesToCare));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// The timer is stopped during the round and re-armed after it, so rounds do not overlap
        /// and each next round starts five minutes after the previous one ends. A failure for one
        /// service is logged, and the loop moves on to the next service.
        /// </summary>
        private void TimerElapsed(object state)
        {
            Timer.Change(-1, -1);

            lock (LockObj)
            {
                foreach (var item in ServicesToCare)
                {
                    try
                    {
                        if ((item == "TS.REPORTER" && !TariscopeSettings.Server.StartupServices.Reporter) || (item == "TS.SCHEDULER" && !TariscopeSettings.Server.StartupServices.Scheduler))
                        {
                            continue;
                        }

                        kestrelLauncher.CareService(item);
                    }
                    catch (Exception ex)
                    {
                        Logger.Error("Rerun service error:");
                        Logger.Exception(ex);
                    }
                }
            }

            Timer.Change(REQUEST_INTERVAL, -1);
        }
    }
}
