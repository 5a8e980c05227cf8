/*
 * Hosted service that periodically asks a remote version file for the newest release and keeps it
 * in the static LastVersion, beside CurrentVersion built from the settings. Configure must be
 * called with the database version and server name before any request is sent. Runs wait for
 * InternetCheckerService to settle and query only when it reports online. Any failure keeps the
 * previous LastVersion.
 */
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.License.Enums;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace QuataRo.Tariscope.WebAdministration.License.Services
{
	public class VersionCheckerService : IHostedService, IDisposable
	{
		private readonly LicenseService LicenseService;
		private const int STARTUP_INTERVAL = 60000;
		private const int REQUEST_INTERVAL = 7200000;
		private static Timer Timer;
		private static bool IsConfigured = false;
		public static TariscopeVersion LastVersion { get; private set; }
		public static TariscopeVersion CurrentVersion { get; private set; }
		public static string DatabaseVersion { get; private set; }
		public static string ServerName { get; private set; }
		public VersionCheckerService(LicenseService licenseService)
		{
			LicenseService = licenseService;
			// Starts at the 0.0.0 placeholder until a check succeeds. ParseExact throws if the
			// release setting is not in yyyyMMdd form.
			LastVersion = new TariscopeVersion();
			CurrentVersion = new TariscopeVersion(
				DateTime.ParseExact(QuataRo.Tariscope.WebAdministration.Settings.CurrentVersion.Release, "yyyyMMdd", CultureInfo.InvariantCulture),
				TariscopeSettings.Links.DefaultDownloadLink,
				QuataRo.Tariscope.WebAdministration.Settings.CurrentVersion.Version);
		}
		public static void Configure(string DatabaseVersion, string ServerName)
		{
			IsConfigured = true;
			VersionCheckerService.DatabaseVersion = DatabaseVersion;
			VersionCheckerService.ServerName = ServerName;
		}
		public Task StartAsync(CancellationToken cancellationToken)
		{
			Timer = new Timer(TimerElapsed);
			// The first check runs one minute after start; each run re-arms the one-shot timer
			// itself.
			Timer.Change(STARTUP_INTERVAL, System.Threading.Timeout.Infinite);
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
		private async void TimerElapsed(object state)
		{
			Timer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
			// While the internet check is pending or updating, retry after 20 seconds instead of
			// waiting the full two hours.
			if (InternetCheckerService.State == InternetState.Pending || InternetCheckerService.State == InternetState.Updating)
			{
				Timer.Change(InternetCheckerService.REQUEST_TIMEOUT, System.Threading.Timeout.Infinite);
				return;
			}
			// Offline or unconfigured runs skip the request and wait two hours.
			if (InternetCheckerService.State == InternetState.Online && IsConfigured)
			{
				try
				{
					using (Stream stream3 = LoadXML(await BuildURL()))
					{
						if (stream3 != null)
						{
							LastVersion = GetVersionInfo(XDocument.Load(stream3));
						}
					}
				}
				catch { }				
			}
			Timer.Change(REQUEST_INTERVAL, System.Threading.Timeout.Infinite);
		}
		/// <summary>
		/// Adds the serial from the cached license info, plus app, version, build date, database
		/// version and server name. It also adds os, which is windows on Windows and linux on any
		/// other platform.
		/// </summary>
		private async Task<string> BuildURL()
		{
			StringBuilder url = new StringBuilder(TariscopeSettings.Links.VersionFile);
			url.Append("?serial=" + await this.LicenseService.SerialKey());
			url.Append("&app=Tariscope");
			url.Append("&version=" + VersionCheckerService.CurrentVersion.Version);
			url.Append("&build_date=" + VersionCheckerService.CurrentVersion.ReleaseDate.ToString("yyyyMMdd"));
			url.Append("&db_version=" + VersionCheckerService.DatabaseVersion);
			url.Append("&server_name=" + VersionCheckerService.ServerName);
			url.Append("&os=" + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? "windows" : "linux"));
			return url.ToString();
		}
		private Stream LoadXML(string Url)
		{
			try
			{
				var request = WebRequest.Create(Url) as HttpWebRequest;
				// Five-second timeout; any failure returns null, which the caller checks before
				// parsing.
				request.Timeout = (int)(TimeSpan.FromSeconds(5.0)).TotalMilliseconds;
				var response = request.GetResponse() as HttpWebResponse;
				return response.GetResponseStream();
			}
			catch
			{
				return null;
			}
		}		
		private TariscopeVersion GetVersionInfo(XDocument x)
		{
			// Expects an Enterprise root with a WebAdministration child holding ReleaseDate
			// (yyyyMMdd) and Version attributes and a DownloadLink element. A missing part throws,
			// which the catch in TimerElapsed absorbs.
			XElement element = x.Element("Enterprise").Element("WebAdministration");
			return new TariscopeVersion(
				DateTime.ParseExact(element.Attribute("ReleaseDate").Value, "yyyyMMdd", CultureInfo.InvariantCulture),
				element.Element("DownloadLink").Value,
				element.Attribute("Version").Value);
		}

	}
}
