/*
 * Holds the aggregator's per-instance options, read from XML in the collector configuration, with
 * property-grid attributes for editing. AggregateTimeModeEnum sets the size of the time bucket
 * each record is rounded into.
 */
using System.ComponentModel;
using IPCollector;
using QuataRo.FlowCollector;

namespace FlowCollector.Aggregator.Tariscope
{
	/// <summary>
	/// Numbering starts at 1, so any value above NoAggregate means records are bucketed; the writer
	/// sends that test as its aggregate flag.
	/// </summary>
	public enum AggregateTimeModeEnum: byte
	{
		NoAggregate = 1,
		EveryMinute,
		Every10Min,
		OnePerHour,
		OnePerDay
	}

	public class TariscopeAggregatorConfiguration
	{
        
		[Category("SQL Server")]
		[Description("Specifies how often records should be flushed to the SQL Server database.")]
		public AggregateModeEnum AggregateMode { get; set; }

		[Category("Aggregation Options")]
		[Description("Specifies whether to aggregate or not the source and destination port fields.")]
		public bool AggregatePort { get; set; }

		[Category("Aggregation Options")]
		[Description("Specifies how to aggregate the data.")]
		public AggregateTimeModeEnum AggregateTime { get; set; }

        [Category("Aggregated data behaviour")]
		[Description("If set to true, saves aggregated data in the database, allowing them to be available for online charging. If false, these data will only be available later, when the database runs its aggregator (every two hours).")]
		public bool OnlineCharging { get; set; }

        
        [Category("Aggregation Options")]
		[Description("Specifies whether aggregate or not the source and destination port fields.")]
		public bool AggregateProtocol { get; set; }

    }
}
