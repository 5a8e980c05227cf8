/*
 * Result of locating an address: the address itself for an internal one, or an external range's
 * start, zone and category, with all zeros when nothing matched.
 */
using QuataRo.FlowCollector.Protocols;

namespace FlowCollector.Aggregator
{
	public struct TariscopeNetworkInfo
	{
		public uint NetworkIP;
		public int ZoneID;
		public int CategoryID;
		public bool IsInternal;

		public TariscopeNetworkInfo(uint ip, int ZoneID, int CategoryID, bool IsInternal)
		{
			this.NetworkIP = ip;
			this.ZoneID = ZoneID;
			this.CategoryID = CategoryID;
			this.IsInternal = IsInternal;
		}

		public override string ToString()
		{
			return string.Format("network: {0}",AddressHelpers.IPv4ToString(this.NetworkIP));
		}
	}

}
