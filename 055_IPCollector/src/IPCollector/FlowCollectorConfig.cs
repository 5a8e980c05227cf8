using System;
using System.Collections.Generic;
using System.IO;

namespace IPCollector
{
    /// <summary>
    /// Settings of one collector profile, kept as the XML file "profile.xml" in the collector's
    /// configuration folder, where the service also writes its log.
    /// </summary>
    public class FlowCollectorConfig
    {
        public static readonly string LogPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Path.Combine("QuataRo", "NetFlowCollector"));

        public static string GetConfigurationFileName(string ProfileName)
        {
            return Path.Combine(LogPath, ProfileName + ".xml");
        }

        public string ServiceID { get; set; }

        /// <summary>UDP ports to listen on, separated by commas.</summary>
        public string Ports { get; set; } = "2055";

        public List<FlowSource> FlowSources { get; set; } = new List<FlowSource>();

        public string ConnectionString { get; set; } = string.Empty;

        public AggregatorType AggregateType { get; set; }

        /// <summary>XML text of the aggregator's own settings.</summary>
        public string AggregatorSpecialOptions { get; set; } = string.Empty;

        /// <summary>Milliseconds between writes of the aggregated records.</summary>
        public long DatabaseFlushInterval { get; set; } = 60000;

        public int MaxRecordsInBuffer { get; set; } = 10000;

        public bool RespectTimeZone { get; set; } = true;

        public LogLevels LogLevel { get; set; } = LogLevels.Status;

        public string TextLogPath { get; set; } = LogPath;

        public string BinLogPath { get; set; } = LogPath;

        public long MaxBinFileSize { get; set; }

        public CompressionMode CompressionMode { get; set; }

        public NewLogPeriod NewLogPeriod { get; set; }
    }
}
