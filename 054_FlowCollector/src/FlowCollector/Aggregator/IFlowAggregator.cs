/*
 * Abstract base for flow aggregators: subclasses implement Start, Stop and IsRunning, and share a
 * Logger and a Configuration property they may override. SaveConfiguration lets a subclass ask its
 * host, through the WriteConfiguration event, to persist settings.
 */
using System;
using System.Threading;
using Microsoft.Win32;
using QuataRo.FlowCollector;
using QuataRo.FlowCollector.Protocols;
using IPCollector;
namespace FlowCollector.Aggregator
{
	public abstract class IFlowAggregator
	{
		public abstract bool Start();
		public abstract bool Stop();
		public abstract bool IsRunning();

		public virtual FlowCollectorConfig Configuration { get; set; }

		public Logger Logger { get; set; } = Logger.Instance;

		public delegate void WriteConfigurationEventHandler(object sender, SaveConfigurationEventArgs e);
		public event WriteConfigurationEventHandler WriteConfiguration;

		public void SaveConfiguration()
		{
			if (WriteConfiguration != null)
			{
				WriteConfiguration(this, new SaveConfigurationEventArgs(string.Empty));
			}
		}

		public event EventHandler Stopped;

		/// <summary>
		/// The base keeps neither argument; a subclass stores the storage and the event itself.
		/// </summary>
		protected IFlowAggregator(FlowsStorage StorageInstance, ManualResetEvent mevent)
		{
		}
	}
}
