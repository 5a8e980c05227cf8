using System;
using System.Net;
using System.ServiceProcess;
using System.Threading;
using System.Timers;
using IPCollector;
using FlowCollector;
using FlowCollector.Aggregator;
using System.Windows.Forms;
using System.Data.SqlClient;
using FlowCollector.Aggregator.Standalone;
using System.IO;
using QuataRo.Shared.Licensing;
using System.Collections.Generic;
using System.Diagnostics;

public class tsCollector : ServiceBase
{
    #region Private members

    private const int SERVICE_COMMAND_UPDATESETTINGS = 129;
    FlowCollectorLicenseController LicenseSource;
    FlowCollectorConfig Configuration;
    internal readonly FlowsStorage FlowsStorageInstance;
    private readonly Collector CollectorInstance;
    FlowCollector.Aggregator.IFlowAggregator AggregatorInstance;

    System.Timers.Timer tmrLook;

    readonly NamedPipes.Server NamedPipesServer;

    private string ApplicationConfigPath;
    private string ConfigFile;
    readonly string ProfileName;
    private System.ComponentModel.IContainer components;
    readonly ProcessTerminator processTerminator = new ProcessTerminator();
    private readonly ManualResetEvent manualResetEvent = new ManualResetEvent(false);
    #endregion

    #region Constructors and destructors

    public tsCollector(string ProfileName)
    {
        this.ProfileName = ProfileName;
        InitializeComponent(Messages.ServiceName + ProfileName);

        try
        {
            tmrLook = new System.Timers.Timer(3600  * 1000);
            tmrLook.Elapsed += tmrLook_Elapsed;
            tmrLook.Start();

            FlowsStorageInstance = new FlowsStorage();
            CollectorInstance = new Collector(FlowsStorageInstance, manualResetEvent); 

            if (ProfileName != ServiceInfo.ProfileLogProcessor)
            {
                NamedPipesServer = new NamedPipes.Server();
                NamedPipesServer.MessageReceived += pServer_MessageReceived;
                NamedPipesServer.PipeName = Messages.ServiceName + ProfileName;
            }

        }
        catch (Exception e)
        {
            Logger.Exception("Service initializer", e);
        }
    }

    private void InitializeComponent(string serviceName)
    {
        this.components = new System.ComponentModel.Container();
        this.ServiceName = serviceName;
        this.CanPauseAndContinue = true;
    }

    #endregion

    #region Service Control Events

    /// <summary>
    /// Controls the starting of the service
    /// </summary>
    /// <param name="args"></param>
    protected override void OnStart(string[] args)
    {
        ApplicationConfigPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ServiceInfo.ConfigLocation);
        Logger.Configure(ApplicationConfigPath, ProfileName, LogLevels.Debug);
        Logger.Status(Messages.StartingService, ProfileName);

        try
        {
            if (NamedPipesServer != null)
            {
                NamedPipesServer.Start();

                Logger.Status(Messages.NamedPipeServerStarted);
            }

            ReadConfiguration();
            ApplyConfiguration();

            Logger.Status(Messages.ConfigurationLoaded);

            CollectorInstance.Start();
            Logger.Status(Messages.CollectorStarted);

            AggregatorInstance.Start();
            Logger.Status(Messages.AggregatorStarted);

            Logger.Status(Messages.ServiceStarted);

            if (ProfileName != ServiceInfo.ProfileLogProcessor)
            {
                Logger.Status(Messages.LogLevelStatus, Configuration.LogLevel.ToString());
                Logger.Status(Messages.LogsFolder, Configuration.TextLogPath);
                Logger.Status(Messages.LogCompression, Configuration.CompressionMode.ToString());

                Logger.Status(Configuration.AggregateType == AggregatorType.FenbelixDatabase ? string.Format(Messages.StatisticsSubsystemEnabled, Configuration.MaxRecordsInBuffer) : Messages.NoStatistics);
            }

            if (Configuration.AggregateType == AggregatorType.CustomDatabase)
            {
                LicenseSource = new FlowCollectorLicenseController();
                LicenseSource.Load(string.Empty);
                if (LicenseSource.Validate() != EnumVerifyResult.OK)
                {
                    Logger.Error(LicenseController.DecodeString("J96pNUFcfti1qTQ+EmUnVvbHu8mT6lJuHW1EXHOUJ7d9r9AkroJHOWtl1XKLlFcSK/8MUBPKYGTzdVXC/FEmVExb28ni+JTZy5Hmn7C6yYYHhH36mi2k8eDzLPNzsBx2"), EventLogEntryType.Error);
                    processTerminator.start();
                }
            }
        }
        catch (Exception e)
        {
            Logger.Exception("Service start", e);
            Stop();
        }
    }

    /// <summary>
    /// Controls the stopping of the service
    /// </summary>
    protected override void OnStop()
    {
        try
        {
            Logger.Info(Messages.StoppingCollector);
            CollectorInstance.Stop();

            Logger.Info(Messages.StoppingAggregator);
            if (AggregatorInstance != null) AggregatorInstance.Stop();

            try
            {
                NamedPipesServer.Stop();
            }
            catch (Exception)
            {
            }

            if (manualResetEvent != null) manualResetEvent.Close();
        }
        catch (Exception e)
        {
            Logger.Exception("Stop", e);
        }

        FlowsStorageInstance.IsCollectorTerminated = true;
        Logger.Status(Messages.ServiceStopped);
        ExitCode = 0;
    }

    /// <summary>
    /// Service pause handler
    /// </summary>
    protected override void OnPause()
    {
        RequestAdditionalTime(3000);
        CollectorInstance.Stop();
        AggregatorInstance.Stop();
        Logger.Status(Messages.ServicePaused);
    }

    /// <summary>
    /// Service resume handler
    /// </summary>
    protected override void OnContinue()
    {
        try
        {
            ReadConfiguration();
            ApplyConfiguration();
            CollectorInstance.Start();
            AggregatorInstance.Start();
            Logger.Status(Messages.ServiceStartedAfterPause);
        }
        catch (Exception e)
        {
            Logger.Exception(Messages.ServiceContinue, e);
        }
    }

    protected override void OnCustomCommand(int command)
    {
        if (command == SERVICE_COMMAND_UPDATESETTINGS)
        {
            RefreshConfiguration();
        }

        base.OnCustomCommand(command);
    }

    void pServer_MessageReceived(NamedPipes.Server.Client client, string filename)
    {
        RefreshConfiguration();
        Logger.Status("Configuration changes applied");
    }

    /// <summary>
    /// Refreshes the service parameters
    /// </summary>
    private void RefreshConfiguration()
    {
        try
        {
            Logger.Status(Messages.RefreshingParameters);

            ReadConfiguration();
            ConfigureCollectorParameters();

            Logger.Status(Messages.CollectorRestart);
            CollectorInstance.Stop();
            CollectorInstance.Start();
            Logger.Status(Messages.CollectorRestarted);

            if (AggregatorInstance != null) AggregatorInstance.Stop();
            ConfigureAggregatorParameters();
            AggregatorInstance.Start();

            Logger.Status(Messages.ParametersRefreshed);
        }
        catch (Exception e)
        {
            Logger.Exception("Settings refresh", e);
        }
    }

    private void SaveConfiguration()
    {
        if (!PathHelpers.EnsurePathExists(ApplicationConfigPath))
            throw new Exception("Cannot create configuration path");

        ConfigFile = Path.Combine(ApplicationConfigPath, ProfileName + ".xml");

        try
        {
            Serializer.ToXmlFile<FlowCollectorConfig>(Configuration, ConfigFile);
        }
        catch (Exception xEx)
        {
            Logger.Error(string.Format("Cannot save configuration: {0}", xEx.Message));
        }
    }

    private void ReadConfiguration()
    {
        if (!PathHelpers.EnsurePathExists(ApplicationConfigPath))
            throw new Exception("Cannot create configuration path");

        ConfigFile = Path.Combine(ApplicationConfigPath, ProfileName + ".xml");

        Logger.Debug(string.Format("Reading Configuration from {0}.", ConfigFile));

        Configuration = new FlowCollectorConfig();

        try
        {
            Configuration = Serializer.FromXmlFile<FlowCollectorConfig>(Configuration, ConfigFile);
            Configuration.AggregateType = AggregatorType.CustomDatabase;
            Configuration.ServiceID = ProfileName;
            PathHelpers.EnsurePathExists(Configuration.BinLogPath);
        }
        catch
        {
            if (ProfileName == "tariscope")
            {
                Configuration.ConnectionString = "Data Source=.;Initial Catalog=Tariscope;Integrated Security=True";
                Configuration.AggregateType = AggregatorType.TariscopeDatabase;
            }
        }

        try
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(Configuration.ConnectionString);
            builder.ApplicationName = string.Format("QuataRo FlowCollector {0}", Application.ProductVersion);
            builder.AsynchronousProcessing = true;
            Configuration.ConnectionString = builder.ToString();
        }
        catch
        {
        }

        if (!File.Exists(ConfigFile))
        {
            StandaloneAggregatorConfiguration savedConfiguration = new StandaloneAggregatorConfiguration();

            savedConfiguration.AggregateKeyFields.Add(TemplateType.IPV4_SRC_ADDR.ToString());
            savedConfiguration.AggregateKeyFields.Add(TemplateType.IPV4_DST_ADDR.ToString());
            savedConfiguration.AggregateKeyFields.Add(TemplateType.IPV6_SRC_ADDR.ToString());
            savedConfiguration.AggregateKeyFields.Add(TemplateType.IPV6_DST_ADDR.ToString());
            savedConfiguration.Storage = new StorageProperties();
            Configuration.AggregatorSpecialOptions = Serializer.ToXml(savedConfiguration);
            Serializer.ToXmlFile(Configuration, ConfigFile);
        }
    }

    private void ApplyConfiguration()
    {
        Logger.Configure(ApplicationConfigPath, ProfileName, Configuration.LogLevel);

        ConfigureCollectorParameters();
        ConfigureAggregatorParameters();
    }

    private void ConfigureCollectorParameters()
    {
        if (!PathHelpers.EnsurePathExists(Configuration.BinLogPath)) throw new Exception(string.Format("Cannot create binary log folder:{0}", Configuration.BinLogPath));

        CollectorInstance.Configuration = Configuration;

        CollectorInstance.SaveConfiguration += new EventHandler(CollectorInstance_SaveConfiguration);

        CollectorInstance.AllowedFlowSources = new List<IPAddress>();
        foreach (FlowSource flowSource in Configuration.FlowSources)
        {
            try
            {
                if (flowSource.IsActive) CollectorInstance.AllowedFlowSources.Add(IPAddress.Parse(flowSource.Address));
            }
            catch (Exception xEx)
            {
                Logger.Error(string.Format("Cannot parse flow source IP address:{0}, error: {1}", flowSource.Address, xEx.Message));
            }
        }
    }

    void CollectorInstance_SaveConfiguration(object sender, EventArgs e)
    {
        SaveConfiguration();
    }

    private void ConfigureAggregatorParameters()
    {
        switch (Configuration.AggregateType)
        {
            case AggregatorType.TariscopeDatabase:
                {
                    AggregatorInstance = new TariscopeAggregator(FlowsStorageInstance, manualResetEvent);
                    break;
                }
            case AggregatorType.CustomDatabase:
                {
                    AggregatorInstance = new StandaloneAggregator(FlowsStorageInstance, manualResetEvent);
                    break;
                }
            default:
                {
                    AggregatorInstance = new TariscopeAggregator(FlowsStorageInstance, manualResetEvent);
                    break;
                }
        }

        AggregatorInstance.Configuration = Configuration;
    }

    #endregion

    public void Start()
    {
        OnStart(new string[] { string.Empty });
    }

    private void tmrLook_Elapsed(object sender, ElapsedEventArgs e)
    {
        if (Configuration.AggregateType == AggregatorType.TariscopeDatabase || Configuration.AggregateType == AggregatorType.FenbelixDatabase)
        {
            return;
        }

        try
        {
            if (LicenseSource == null) return;

            if (LicenseSource.Validate() == EnumVerifyResult.OK)
            {
                return;
            }

            Logger.Error(LicenseController.DecodeString("J96pNUFcfti1qTQ+EmUnVvbHu8mT6lJuHW1EXHOUJ7d9r9AkroJHOWtl1XKLlFcSK/8MUBPKYGTzdVXC/FEmVExb28ni+JTZy5Hmn7C6yYYHhH36mi2k8eDzLPNzsBx2"), EventLogEntryType.Error);
            processTerminator.start();
        }
        catch
        {
        }
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }
}

internal class ProcessTerminator : IDisposable
{
    System.Timers.Timer exitTimer;

    public void start()
    {
        Random random = new Random();
        exitTimer = new System.Timers.Timer(random.Next(5000));
        exitTimer.Elapsed += exitTimer_Elapsed;
        exitTimer.Start();
    }

    static void exitTimer_Elapsed(object sender, ElapsedEventArgs e)
    {
        Environment.Exit(0);
    }

    public void Dispose()
    {
        if (exitTimer != null) exitTimer.Dispose();
    }
}
