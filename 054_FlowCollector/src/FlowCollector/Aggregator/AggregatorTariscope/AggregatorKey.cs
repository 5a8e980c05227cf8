/*
 * Identifies one aggregation bucket by a flow's addresses, ports, protocol, next hop and time
 * bucket. The aggregator uses it as its dictionary key, so records with equal fields merge into
 * one entry.
 */
using System;
using System.ServiceProcess;
using System.Data.SqlClient;
using QuataRo.FlowCollector.Aggregator;
using FlowCollector.Aggregator.Tariscope;
using QuataRo.FlowCollector;

namespace FlowCollector.Aggregator.AggregatorTariscope
{
	public struct AggregatorKey
	{
		public uint srcIP;
		public ushort srcPort;
		public uint dstIP;
		public ushort dstPort;
		public byte Protocol;
		public uint NextHopIP;
		public DateTime ItemTime;

		/// <summary>
		/// XORs the seven field hashes, the same seven fields Equals compares, so equal keys give
		/// equal hashes.
		/// </summary>
		public override Int32 GetHashCode()
		{
			return dstIP.GetHashCode() ^ srcIP.GetHashCode() ^ srcPort.GetHashCode() ^ dstPort.GetHashCode() ^ Protocol.GetHashCode() ^ NextHopIP.GetHashCode() ^ ItemTime.GetHashCode();
		}

		public override bool Equals(object obj)
		{
			AggregatorKey o = (AggregatorKey)obj;
			return dstIP == o.dstIP && dstPort == o.dstPort && srcIP == o.srcIP && srcPort == o.srcPort && Protocol == o.Protocol && NextHopIP == o.NextHopIP && ItemTime == o.ItemTime;
		}
	}
}
