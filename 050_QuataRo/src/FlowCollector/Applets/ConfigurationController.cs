/*
 * Loads, saves and signals the standalone collector configuration, which is kept in one XML file.
 * The aggregator's own settings are stored as an XML string inside the collector config and are
 * parsed from it on demand.
 */
using System;
using FlowCollector.Aggregator.Standalone;
using IPCollector;
using System.IO;
using QuataRo.Shared.Components;
using QuataRo.Shared.Extensions;

namespace FlowCollector.Applets
{
    public class ConfigurationController
    {
        public const string ApplicationName = "standalone";
        /// <summary>
        /// Computed once at type initialisation; this creates the QuataRo common folder but not the
        /// NetFlowCollector subfolder inside it.
        /// </summary>
        public static readonly string Filename = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "NetFlowCollector", string.Format("{0}.xml", ConfigurationController.ApplicationName));

        public static FlowCollectorConfig ReadConfiguration()
        {
            try
            {
                return Serializer.FromXmlFile(new FlowCollectorConfig(), Filename);
            }
            catch
            {
                // Any read or parse failure yields a default config whose aggregator options hold
                // a serialised default StandaloneAggregatorConfiguration, so a later parse of
                // those options still succeeds.
                var cfg = new FlowCollectorConfig();
                cfg.AggregatorSpecialOptions = Serializer.ToXml(new StandaloneAggregatorConfiguration());
                return cfg;
            }
        }

        public static StandaloneAggregatorConfiguration ReadStandaloneAggregatorConfig()
        {
            try
            {
                // Rereads the file on each call; an options string that fails to parse falls back
                // to defaults.
                return Serializer.FromXml(new StandaloneAggregatorConfiguration(), ReadConfiguration().AggregatorSpecialOptions);
            }
            catch
            {
                return new StandaloneAggregatorConfiguration();
            }
        }

        public static void SaveConfiguration(FlowCollectorConfig flowCollectorConfig)
        {
            if (!Serializer.ToXmlFile<FlowCollectorConfig>(flowCollectorConfig, Filename))
            {
                throw new InvalidOperationException("Cannot save configuration file :" + Filename);
            }
        }
        public static void SendServiceSignal()
        {
            // Sends the value 129 to the service named FLOWCOLLECTOR.standalone.
            ServiceInstallerAPI.ServiceSendSignal(string.Format("FLOWCOLLECTOR.{0}", ConfigurationController.ApplicationName), 129);
        }
    }
}
