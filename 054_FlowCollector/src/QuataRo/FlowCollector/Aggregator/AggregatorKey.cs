/*
 * Value-type key identifying one aggregation bucket: a flow's addresses, ports, protocol, next
 * hop, PBX id and truncated time. The aggregator uses it as a dictionary key when it sums byte
 * counters.
 */
using System;

namespace QuataRo.FlowCollector.Aggregator
{
    public struct AggregatorKey
    {
        public uint srcIP;
        public ushort srcPort;
        public uint dstIP;
        public ushort dstPort;
        public byte Protocol;
        public UInt32 NextHopIP;
        public int PbxId;
        public DateTime ItemTime;

        /// <summary>
        /// Mixes only the addresses, ports, time and PbxId. Keys that differ just in Protocol or
        /// NextHopIP share a hash, and Equals still tells them apart.
        /// </summary>
        public override int GetHashCode()
        {
            return dstIP.GetHashCode() ^
                    srcIP.GetHashCode() ^
                    srcPort.GetHashCode() ^
                    dstPort.GetHashCode() ^
                    ItemTime.GetHashCode() ^
                    PbxId;
        }
        public override bool Equals(object obj)
        {
            AggregatorKey o = (AggregatorKey)obj;
            return dstIP == o.dstIP &&
                srcIP == o.srcIP &&
                srcPort == o.srcPort &&
                dstPort == o.dstPort &&
                Protocol == o.Protocol &&
                NextHopIP == o.NextHopIP &&
                ItemTime == o.ItemTime &&
                PbxId == o.PbxId;
        }
    }
}
