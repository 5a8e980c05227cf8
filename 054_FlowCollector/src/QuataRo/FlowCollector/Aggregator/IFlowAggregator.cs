/*
 * Defines what a flow aggregator provides: Start, Stop and IsRunning for its lifecycle, a
 * configuration and logger set by the host, and events through which it can ask the host to save
 * configuration or report that it stopped.
 */
using System;
using QuataRo.FlowCollector.Configuration;
using QuataRo.Shared.Logger;
using System.Threading;

namespace QuataRo.FlowCollector.Aggregator
{
    public class SaveConfigurationEventArgs : EventArgs
    {
        public SaveConfigurationEventArgs(string s)
        {
            ConfigurationText = s;
        }
        public string ConfigurationText { get; private set; }
    }
    public abstract class IFlowAggregator
    {
        public abstract bool Start();
        public abstract bool Stop();
        public abstract bool IsRunning();
        public virtual IPCollector.FlowCollectorConfig Configuration { get; set; }
        public Logger Logger { get; set; }
        public event WriteConfigurationEventHandler WriteConfiguration;
        public delegate void WriteConfigurationEventHandler(object sender, SaveConfigurationEventArgs e);
        public event EventHandler Stopped;

        protected IFlowAggregator(FlowsStorage StorageInstance, ManualResetEvent mevent)
        {
        }

        /// <summary>
        /// Raises WriteConfiguration with an empty configuration text, and does nothing when no
        /// handler is attached.
        /// </summary>
        public void SaveConfiguration()
        {
            if (WriteConfiguration is object)
            {
                WriteConfiguration(this, new SaveConfigurationEventArgs(string.Empty));
            }
        }
    }
}
