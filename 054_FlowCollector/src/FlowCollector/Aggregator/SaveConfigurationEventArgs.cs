/*
 * Event data carrying a configuration text for a save request.
 */
using System;

namespace FlowCollector.Aggregator
{
	public class SaveConfigurationEventArgs : EventArgs
	{
		public SaveConfigurationEventArgs(string s)
		{
			ConfigurationText = s;
		}

		public string ConfigurationText { get; private set; }
	}

}
