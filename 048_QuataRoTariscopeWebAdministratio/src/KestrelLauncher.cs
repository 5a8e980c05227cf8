/*
 * Starts, stops and checks the Tariscope microservices as operating-system services. Each call
 * picks one of two branches: on Windows it uses ServiceInstallerAPI, and elsewhere it writes
 * systemd unit files and runs shell commands through Unix.Bash. Each Run method creates or
 * installs the service if it is missing and then starts it. Each Stop method stops the service if
 * it is running and then removes it, so a stopped service no longer exists until the next Run. Run
 * and Stop return the service name on success, or an empty string when an exception was caught and
 * logged.
 */
using System;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Threading;
using QuataRo.Shared.Components;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	// ReSharper disable once InconsistentNaming
	public class KestrelLauncher
	{
		#region Properties

		/// <summary>
		/// Computed once when the instance is created, and every public method branches on it. Any
		/// platform that is not Windows takes the Linux path.
		/// </summary>
		private readonly bool IsWindows = RuntimeInformation.IsOSPlatform(OSPlatform.Windows);

		#endregion


		#region Public Methods

		/// <summary>
		/// On Linux the service runs the hotel-systems assembly with no extra arguments. On Windows
		/// it runs kestrel.exe with the id "Hotels".
		/// </summary>
		public string RunHotelSystems()
		{
			if (!IsWindows)
				return LinuxRunService(HOTEL_SYSTEMS_SVC, Resource.HotelSystem, TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.HotelSystemsService);

			return WindowsRunService(HOTEL_SYSTEMS_SVC, "Hotels", Resource.HotelSystem, Resource.CallExportSvcTip);
		}

		public string StopHotelSystems()
		{
			if (!IsWindows)
				return LinuxStopService(HOTEL_SYSTEMS_SVC, Resource.HotelSystem);

			return WindowsStopService(HOTEL_SYSTEMS_SVC, Resource.HotelSystem);
		}

		/// <summary>
		/// Guardian, Forecasting and Watchdog share one AI service binary on Linux, told apart only
		/// by the /type argument (3, 1 and 2). On Windows they are told apart by the ids "AI 3",
		/// "AI 1" and "AI 2".
		/// </summary>
		public string RunGuardian()
		{
			if (!IsWindows)
				return LinuxRunService(GUARDIAN_SVC, Resource.GuardianSvcName, TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.AIService, "/type=3");

			return WindowsRunService(GUARDIAN_SVC, "AI 3", Resource.GuardianSvcName, Resource.GuardianSvcDescription);
		}

		public string StopGuardian()
		{
			if (!IsWindows)
				return LinuxStopService(GUARDIAN_SVC, Resource.GuardianSvcName);

			return WindowsStopService(GUARDIAN_SVC, Resource.GuardianSvcName);
		}

		public string RunForecasting()
		{
			if (!IsWindows)
				return LinuxRunService(FORECASTING_SVC, Resource.PredictionSvcName, TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.AIService, "/type=1");

			return WindowsRunService(FORECASTING_SVC, "AI 1", Resource.PredictionSvcName, Resource.PredictionSvcDesc);
		}

		public string StopForecasting()
		{
			if (!IsWindows)
				return LinuxStopService(FORECASTING_SVC, Resource.PredictionSvcName);

			return WindowsStopService(FORECASTING_SVC, Resource.PredictionSvcName);
		}

		public string RunWatchdog()
		{
			if (!IsWindows)
				return LinuxRunService(WATCHDOG_SVC, Resource.WatchdogSvcName, TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.AIService, "/type=2");

			return WindowsRunService(WATCHDOG_SVC, "AI 2", Resource.WatchdogSvcName, Resource.WatchdogSvcDescription);
		}

		public string StopWatchdog()
		{
			if (!IsWindows)
				return LinuxStopService(WATCHDOG_SVC, Resource.WatchdogSvcName);

			return WindowsStopService(WATCHDOG_SVC, Resource.WatchdogSvcName);
		}

		public string RunScheduler()
		{
			if (!IsWindows)
				return LinuxRunService(SCHEDULER_SVC, Resource.TariscopeScheduler, TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.SchedulerService);

			return WindowsRunService(SCHEDULER_SVC, "Scheduler", Resource.TariscopeScheduler, Resource.SchedulerDescription);
		}

		public string StopScheduler()
		{
			if (!IsWindows)
				return LinuxStopService(SCHEDULER_SVC, Resource.TariscopeScheduler);

			return WindowsStopService(SCHEDULER_SVC, Resource.TariscopeScheduler);
		}

		public string RunReporter()
		{
			if (!IsWindows)
				return LinuxRunService(REPORTER_SVC, Resource.TariscopeReporter, TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.ReporterService);

			return WindowsRunService(REPORTER_SVC, "Reporter", Resource.TariscopeReporter, Resource.ReporterDescription);
		}

		public string StopReporter()
		{
			if (!IsWindows)
				return LinuxStopService(REPORTER_SVC, Resource.TariscopeReporter);

			return WindowsStopService(REPORTER_SVC, Resource.TariscopeReporter);
		}

		/// <summary>
		/// The profile name appears unchanged in the display name, but spaces become underscores in
		/// the service name and argument. For "Main Office" the Linux unit is
		/// TS.OBSERVER.Main_Office, started with /name=Main_Office, and the Windows id is "Observer
		/// Main_Office".
		/// </summary>
		public string RunObserver(string Name)
		{
			if (!IsWindows)
				return LinuxRunService(GetObserverServiceName(Name), $"Tariscope Observer ({Name})", TariscopeSettings.Paths.Microservices, TariscopeSettings.Paths.ObserverService, $"/name={Name.Replace(" ", "_")}");

			return WindowsRunService(GetObserverServiceName(Name), $"Observer {Name.Replace(" ", "_")}", $"Tariscope Observer ({Name})", Resource.ObserverDescription);
		}

		public string StopObserver(string Name)
		{
			if (!IsWindows)
				return LinuxStopService(GetObserverServiceName(Name), $"Tariscope Observer ({Name})");

			return WindowsStopService(GetObserverServiceName(Name), $"Tariscope Observer ({Name})");
		}

		/// <summary>
		/// On Linux only the presence of the unit file is checked. On Windows an exception is
		/// logged and reported as false.
		/// </summary>
		public bool ObserverExist(string Name)
		{
			if (!IsWindows)
				return LinuxServiceExist(GetObserverServiceName(Name));

			return WindowsServiceExist(GetObserverServiceName(Name));
		}

		/// <summary>
		/// Starts the service again if it is not running. On Windows the current status decides how
		/// this is done; on Linux only the running check does.
		/// </summary>
		public void CareService(string ServiceName)
		{
			if (IsWindows)
				WindowsCareService(ServiceName);
			else
				LinuxCareService(ServiceName);
		}

		/// <summary>
		/// On Linux the wait is a bounded poll, so the service may still not be running when this
		/// returns.
		/// </summary>
		public void WaitForRunning(string ServiceName)
		{
			if (IsWindows)
				WindowsWaitForRunning(ServiceName);
			else
				LinuxWaitForRunning(ServiceName);
		}

		/// <summary>
		/// Prefixes the profile name and then turns every space into an underscore, so "Main
		/// Office" gives "TS.OBSERVER.Main_Office".
		/// </summary>
		public string GetObserverServiceName(string ProfileName) => (OBSERVER_SVC_PREFIX + ProfileName).Replace(" ", "_");

		#endregion


		#region Private Methods

		#region Windows implementation

		/// <summary>
		/// Installs under LocalSystem only when no service with this name exists. An existing
		/// service is started as it is, keeping the command line it was installed with.
		/// </summary>
		private string WindowsRunService(string ServiceName, string ServiceId, string ServiceDisplayName, string ServiceDisplayDescription)
		{
			try
			{
				if (!ServiceInstallerAPI.IsServiceInstalled(ServiceName))
				{
					// The executable path is quoted so that a root folder with spaces stays one
					// argument, and the service id follows it. With id "Scheduler" the command
					// line is "<Root>\kestrel.exe" Scheduler.
					string FullPath = "\"" + System.IO.Path.Combine(TariscopeSettings.Paths.Root, "kestrel.exe") + "\" " + ServiceId;
					ServiceInstallerAPI.InstallService(FullPath, ServiceName, ServiceDisplayName, "LocalSystem", "", ServiceDisplayDescription);
				}

				ServiceInstallerAPI.StartService(ServiceName);

				return ServiceName;
			}
			catch(Exception ex) { Logger.Error($"[Windows] Run {ServiceDisplayName} error: {ex.Message}"); }

			return string.Empty;
		}

		/// <summary>
		/// Waits for the Stopped state before uninstalling, so the service is removed only after it
		/// halts. A service that is installed but not running is simply uninstalled.
		/// </summary>
		private string WindowsStopService(string ServiceName, string ServiceDisplayName)
		{
			try
			{
				if(ServiceInstallerAPI.IsServiceRunning(ServiceName))
				{
					ServiceInstallerAPI.StopService(ServiceName);
					ServiceInstallerAPI.WaitForStatus(ServiceName, ServiceControllerStatus.Stopped);
				}

				if(ServiceInstallerAPI.IsServiceInstalled(ServiceName))
					ServiceInstallerAPI.UnInstallService(ServiceName);

				return ServiceName;
			}
			catch(Exception ex) { Logger.Error($"[Windows] Stop {ServiceDisplayName} error: {ex.Message}"); }

			return string.Empty;
		}

		private bool WindowsServiceExist(string ServiceName)
		{
			try
			{
				return ServiceInstallerAPI.IsServiceInstalled(ServiceName);
			}
			catch(Exception ex) { Logger.Error($"Observer existence error: {ex.Message}"); }

			return false;
		}

		/// <summary>
		/// Only Stopped, Paused and the two pending states lead to a start. Running, StartPending
		/// and ContinuePending fall through the switch with no action.
		/// </summary>
		private void WindowsCareService(string ServiceName)
		{
			switch(ServiceInstallerAPI.ServiceStatus(ServiceName))
			{
				case ServiceControllerStatus.Stopped:
				case ServiceControllerStatus.Paused:
					Logger.Status($"Service {ServiceName} stopped, try to run");
					ServiceInstallerAPI.StartService(ServiceName);
					break;
				// A pending pause or stop is waited out first, so StartService is sent only once
				// the service has settled into Paused or Stopped.
				case ServiceControllerStatus.PausePending:
					Logger.Status($"Service {ServiceName} stopped, try to run");
					ServiceInstallerAPI.WaitForStatus(ServiceName, ServiceControllerStatus.Paused);
					ServiceInstallerAPI.StartService(ServiceName);
					break;
				case ServiceControllerStatus.StopPending:
					Logger.Status($"Service {ServiceName} stopped, try to run");
					ServiceInstallerAPI.WaitForStatus(ServiceName, ServiceControllerStatus.Stopped);
					ServiceInstallerAPI.StartService(ServiceName);
					break;
			}
		}

		private void WindowsWaitForRunning(string ServiceName)
		{
			ServiceInstallerAPI.WaitForStatus(ServiceName, ServiceControllerStatus.Running);
		}

		#endregion

		#region Linux implementation

		/// <summary>
		/// Creates the systemd unit only when /etc/systemd/system has no file for this name, then
		/// starts it with the service command. The display name is used only in the error log.
		/// </summary>
		private string LinuxRunService(string ServiceName, string ServiceDispalyName, string WorkFolder, string ServicePath, string Arguments="")
		{
			try
			{
				if (!LinuxServiceExist(ServiceName))
				{
					LinuxCreateServiceFile(ServiceName, WorkFolder, ServicePath, Arguments);
				}

				// The name is single-quoted for the shell, so an observer name containing spaces
				// cannot split the command.
				Unix.Bash($"sudo service {ShellQuote(ServiceName)} start");
				return ServiceName;
			}
			catch(Exception ex) { Logger.Error($"[Linux] Run {ServiceDispalyName} error: {ex.Message}"); }

			return string.Empty;
		}

		/// <summary>
		/// Stops the unit only when the systemctl listing shows it running, then deletes its unit
		/// file, so the next Run writes a fresh one.
		/// </summary>
		private string LinuxStopService(string ServiceName, string ServiceDispalyName)
		{
			try
			{
				if (LinuxIsServiceRunnig(ServiceName))
				{
					Unix.Bash($"sudo service {ShellQuote(ServiceName)} stop");
				}

				if (LinuxServiceExist(ServiceName))
				{
					LinuxDeleteServiceFile(ServiceName);
				}
				return ServiceName;
			}
			catch(Exception ex) { Logger.Error($"[Linux] Stop {ServiceDispalyName} error: {ex.Message}"); }

			return string.Empty;
		}

		private void LinuxCareService(string ServiceName)
		{
			if (!LinuxIsServiceRunnig(ServiceName))
			{
				Unix.Bash($"sudo service {ShellQuote(ServiceName)} start");
			}
		}

		/// <summary>
		/// Polls once a second and sleeps even after a successful check. The counter ends the loop
		/// after six checks, so the wait lasts about six seconds at most.
		/// </summary>
		private void LinuxWaitForRunning(string ServiceName)
		{
			bool flag = true;
			int counter = 0;
			while (flag)
			{
				flag = !LinuxIsServiceRunnig(ServiceName);
				Thread.Sleep(1000);
				++counter;

				if (counter >5)
				{
					flag = false;
				}
			}
		}

		/// <summary>
		/// Existence means only that the unit file is present, not that systemd has loaded or
		/// started it.
		/// </summary>
		private bool LinuxServiceExist(string Name)
		{
			return System.IO.File.Exists(System.IO.Path.Combine("/etc/systemd/system", Name + ".service"));
		}

		/// <summary>
		/// Greps the whole systemctl listing for lines containing the name and treats the word
		/// "running" anywhere in that output as running.
		/// </summary>
		private bool LinuxIsServiceRunnig(string ServiceName)
		{
			return Unix.Bash($"sudo systemctl | grep {ShellQuote(ServiceName)}").Contains("running");
		}

		/// <summary>
		/// The template placeholders take, in order, the working directory, the assembly path, the
		/// arguments and the service name (used as the syslog identifier). daemon-reload follows so
		/// that systemd reads the new unit before it is started.
		/// </summary>
		private void LinuxCreateServiceFile(string ServiceName, string WorkingDirectory, string ServicePath, string Arguments)
		{
			System.IO.File.WriteAllText(
				System.IO.Path.Combine("/etc/systemd/system", ServiceName + ".service"),
				string.Format(LINUX_SERVICE_FILE, WorkingDirectory, ServicePath, Arguments, ServiceName));

			Unix.Bash($"sudo systemctl daemon-reload");
		}

		/// <summary>
		/// After the file is removed, daemon-reload drops the unit from systemd and reset-failed
		/// clears any failed-state records for units.
		/// </summary>
		private void LinuxDeleteServiceFile(string ServiceName)
		{
			if (System.IO.File.Exists(System.IO.Path.Combine("/etc/systemd/system", ServiceName + ".service")))
			{
				System.IO.File.Delete(System.IO.Path.Combine("/etc/systemd/system", ServiceName + ".service"));
				Unix.Bash($"sudo systemctl daemon-reload");
				Unix.Bash($"sudo systemctl reset-failed");
			}
		}

		/// <summary>
		/// Wraps the value in single quotes and rewrites each embedded quote as '\'' (close,
		/// escaped quote, reopen). For example, a'b becomes 'a'\''b', and null becomes ''.
		/// </summary>
		private static string ShellQuote(string Value)
		{
			return "'" + (Value ?? string.Empty).Replace("'", "'\\''") + "'";
		}

		#endregion

		#endregion


		#region Constants

		public const string REPORTER_SVC = "TS.REPORTER";
		public const string SCHEDULER_SVC = "TS.SCHEDULER";
		public const string WATCHDOG_SVC = "TS.WATCHDOG";
		public const string FORECASTING_SVC = "TS.FORECASTING";
		public const string GUARDIAN_SVC = "TS.GUARDIAN";
		public const string HOTEL_SYSTEMS_SVC = "TS.HOTELS";

		/// <summary>
		/// Combined with the profile name by GetObserverServiceName.
		/// </summary>
		private const string OBSERVER_SVC_PREFIX = "TS.OBSERVER.";

		/// <summary>
		/// Filled in by string.Format in LinuxCreateServiceFile, so the text must contain no other
		/// braces. systemd restarts the process ten seconds after it exits for any reason, and runs
		/// it as root.
		/// </summary>
		private const string LINUX_SERVICE_FILE = @"
[Unit]
Description=Tariscope microservice daemon

[Service]
WorkingDirectory={0}
ExecStart=/usr/bin/dotnet {1} {2}
Restart=always
# Restart service after 10 seconds if the dotnet service crashes:
RestartSec=10
KillSignal=SIGINT
SyslogIdentifier={3}
User=root
Environment=ASPNETCORE_ENVIRONMENT=Production
Environment=DOTNET_PRINT_TELEMETRY_MESSAGE=false

[Install]
WantedBy=multi-user.target
";

		#endregion
	}
}
