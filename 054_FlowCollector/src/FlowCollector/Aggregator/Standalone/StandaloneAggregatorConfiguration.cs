using System.Collections.Generic;
using QuataRo.FlowCollector.Storage;

namespace FlowCollector.Aggregator.Standalone
{
    /// <summary>
    /// Settings of the standalone aggregator, kept as XML text in the profile's
    /// AggregatorSpecialOptions.
    /// </summary>
    public class StandaloneAggregatorConfiguration
    {
        /// <summary>Names of the TemplateType fields whose values make the aggregation key.</summary>
        public List<string> AggregateKeyFields { get; set; } = new List<string>();

        /// <summary>Where the aggregated records are written.</summary>
        public StorageProperties Storage { get; set; } = new StorageProperties();

        /// <summary>Number of buffered records that forces a write before the timer; 0 or less turns it off.</summary>
        public int MaximumBufferedFlows { get; set; }
    }
}
