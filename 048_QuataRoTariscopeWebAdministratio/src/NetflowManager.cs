/*
 * Manages the Windows service TSNFCOLLECTOR through ServiceInstallerAPI and edits the flow
 * collector's "tariscope" XML configuration. The aggregator options are stored as an XML string
 * inside the configuration's AggregatorSpecialOptions. Every read therefore parses both layers,
 * and every save writes the inner object back into that string before the file is written. The
 * status, account and IsLocal properties change only when UpdateServiceState is called.
 */
using System;
using System.ServiceProcess;
using FlowCollector.Aggregator.Tariscope;
using IPCollector;
using QuataRo.Shared.Components;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class NetflowManager
	{
		#region Constants

		public const string LOCAL_ACCOUNT = "LocalSystem";

		#endregion


		#region Properties

		public string ServiceName => "TSNFCOLLECTOR";
		public ServiceControllerStatus ServiceStatus {get; private set;}
		public string UserName {get; private set;}
		public bool IsLocal {get; private set;}
		public string ServiceStatusText {get; private set;}

		public string ServiceDisplayName {get; set;} = "netflow";
		public string ServiceDescription {get; set;} = "netflow description";

		public string ServiceFullPath { get { return TariscopeSettings.FlowCollectorSvcPath;} }
		#endregion


		#region Public methods

		/// <summary>
		/// A blank account name is reported as LocalSystem. IsLocal then uses an exact,
		/// case-sensitive comparison, so any other spelling counts as a user account.
		/// </summary>
		public void UpdateServiceState()
		{
			ServiceStatus = ServiceInstallerAPI.ServiceStatus(ServiceName);
			ServiceStatusText = ServiceInstallerAPI.GetStatusText(ServiceStatus);
			UserName = ServiceInstallerAPI.GetServiceUsername(ServiceName);
			if(string.IsNullOrWhiteSpace(UserName)) UserName = LOCAL_ACCOUNT;
			IsLocal = (string.Compare(UserName, LOCAL_ACCOUNT, StringComparison.Ordinal) == 0);
		}

		/// <summary>
		/// Returns false without changes if the service already exists. When both credentials are
		/// blank it installs with a null account; otherwise it uses the given account, even if only
		/// one of the two is set.
		/// </summary>
		public bool InstallService(string UserName = null, string UserPass = null)
		{
			if(!ServiceInstallerAPI.IsServiceInstalled(ServiceName))
			{
				if(string.IsNullOrWhiteSpace(UserName) && string.IsNullOrWhiteSpace(UserPass)) return InstalByLocal();
				return InstalByUser(UserName, UserPass);
			}

			return false;
		}

		public bool UnInstallService() { return ServiceInstallerAPI.UnInstallService(ServiceName); }

		public bool RunService() { return ServiceInstallerAPI.StartService(ServiceName); }

		public bool StopService() { return ServiceInstallerAPI.StopService(ServiceName); }

		/// <summary>
		/// Load errors are logged, and a new default FlowCollectorConfig is returned instead.
		/// </summary>
		public FlowCollectorConfig GetProfile()
		{
			string ConfigurationFileName = FlowCollectorConfig.GetConfigurationFileName("tariscope");

			FlowCollectorConfig ProfileInfo = new FlowCollectorConfig();
			TariscopeAggregatorConfiguration AgregateOption = new TariscopeAggregatorConfiguration();
			try
			{
				ProfileInfo = ProfileInfo.FromXmlFile(ConfigurationFileName);
                AgregateOption = AgregateOption.FromXml(ProfileInfo.AggregatorSpecialOptions);
			}
			catch(Exception ex) { Logger.Exception(ex);}

			return ProfileInfo;
		}

		/// <summary>
		/// As in GetProfile, a parse failure leaves the default options object in place. The outer
		/// configuration is read only to reach the embedded XML.
		/// </summary>
		public TariscopeAggregatorConfiguration GetSpecialOptions()
		{
			string ConfigurationFileName = FlowCollectorConfig.GetConfigurationFileName("tariscope");

			FlowCollectorConfig ProfileInfo = new FlowCollectorConfig();
			TariscopeAggregatorConfiguration AgregateOption = new TariscopeAggregatorConfiguration();
			try
			{
				ProfileInfo = ProfileInfo.FromXmlFile(ConfigurationFileName);
				AgregateOption = AgregateOption.FromXml(ProfileInfo.AggregatorSpecialOptions);
			}
			catch(Exception ex) { Logger.Exception(ex);}

			return AgregateOption;
		}

		/// <summary>
		/// The current file is read first, and any failure returns false without writing, so a file
		/// that cannot be parsed is not replaced by defaults. Only the listed fields change.
		/// </summary>
		public bool SaveProfile(int LogLevel, string Ports, string LogPath, double LogSize, int newFile, int compressingType,
								int agregationTime, bool AgrrFlow, bool AgrrPorts, bool AgrrProtocol, bool UseTimeZone,
								long dbWriteInterval, bool OnlineTariff, string ConnectionString)
		{
			string ConfigurationFileName = FlowCollectorConfig.GetConfigurationFileName("tariscope");

			FlowCollectorConfig ProfileInfo = new FlowCollectorConfig();
			TariscopeAggregatorConfiguration AgregateOption = new TariscopeAggregatorConfiguration();
			try
			{
                ProfileInfo = ProfileInfo.FromXmlFile(ConfigurationFileName);
                AgregateOption = AgregateOption.FromXml(ProfileInfo.AggregatorSpecialOptions);
			}
			catch(Exception ex)
			{
                Logger.Exception(ex);
				return false;
			}

			ProfileInfo.Ports = Ports;
			ProfileInfo.BinLogPath = LogPath;
			ProfileInfo.TextLogPath = LogPath;
			ProfileInfo.AggregateType = AggregatorType.TariscopeDatabase;
			// LogSize is in megabytes: 2.5 gives 2.5 × 1048576 = 2621440 bytes, with any fraction
			// of a byte dropped by the cast.
			ProfileInfo.MaxBinFileSize = (long)(LogSize * 1048576);
            AgregateOption.OnlineCharging = OnlineTariff;
			AgregateOption.AggregateMode = AgrrFlow ? AggregateModeEnum.Network : AggregateModeEnum.Address;
			// These integers are cast straight to enums with no range check, so callers must send
			// values that match each enum's numbering.
			AgregateOption.AggregateTime = (AggregateTimeModeEnum)agregationTime;
			AgregateOption.AggregateProtocol = AgrrProtocol;
			AgregateOption.AggregatePort = AgrrPorts;
			ProfileInfo.ConnectionString = ConnectionString;
			ProfileInfo.LogLevel = (LogLevels) LogLevel;
			ProfileInfo.CompressionMode = (CompressionMode)compressingType;
			ProfileInfo.NewLogPeriod = (NewLogPeriod)newFile;
			ProfileInfo.RespectTimeZone = UseTimeZone;
			ProfileInfo.DatabaseFlushInterval = dbWriteInterval;
            // Without this step the changed aggregator options would not reach the file, since
            // only the outer object is written.
            ProfileInfo.AggregatorSpecialOptions = AgregateOption.ToXml();
			return ProfileInfo.ToXmlFile(ConfigurationFileName);
		}

		/// <summary>
		/// Changes only the ports, the aggregator type and the network-or-address mode, keeping
		/// every other setting from the file.
		/// </summary>
		public bool SaveProfile(string Ports, bool AgrrFlow)
        {
			string ConfigurationFileName = FlowCollectorConfig.GetConfigurationFileName("tariscope");

			FlowCollectorConfig ProfileInfo = new FlowCollectorConfig();
			TariscopeAggregatorConfiguration AgregateOption = new TariscopeAggregatorConfiguration();
            try
            {
				ProfileInfo = ProfileInfo.FromXmlFile(ConfigurationFileName);
				AgregateOption = AgregateOption.FromXml(ProfileInfo.AggregatorSpecialOptions);
			}
			catch (Exception ex)
			{
                Logger.Exception(ex);
				return false;
			}

			ProfileInfo.Ports = Ports;
			ProfileInfo.AggregateType = AggregatorType.TariscopeDatabase;
			AgregateOption.AggregateMode = AgrrFlow ? AggregateModeEnum.Network : AggregateModeEnum.Address;
            ProfileInfo.AggregatorSpecialOptions = AgregateOption.ToXml();
            return ProfileInfo.ToXmlFile(ConfigurationFileName);
        }

		/// <summary>
		/// Sends service control code 129 to the collector. Nothing is written here, so changes
		/// must already be in the configuration file.
		/// </summary>
		public void SettingsChanged(){ ServiceInstallerAPI.ServiceSendSignal(ServiceName, 129); }

		private bool InstalByLocal()
		{
			// The executable path is quoted and followed by tariscope, the same profile name used
			// to locate the configuration file.
			return ServiceInstallerAPI.InstallService($"\"{ServiceFullPath}\" tariscope", ServiceName, ServiceDisplayName,null,null, ServiceDescription);
		}

		private bool InstalByUser(string login, string pass)
		{
			return ServiceInstallerAPI.InstallService($"\"{ServiceFullPath}\" tariscope", ServiceName, ServiceDisplayName, login, pass, ServiceDescription);
		}
		#endregion
	}
}
