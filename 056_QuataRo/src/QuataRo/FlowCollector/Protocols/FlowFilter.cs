using System.Collections.Generic;

namespace QuataRo.FlowCollector.Protocols
{
    /// <summary>
    /// Protocol, host and port lists a record must match; an empty list lets every value pass.
    /// </summary>
    public class FlowFilter
    {
        public ProtocolFilter ProtocolFilter = new ProtocolFilter();
        public HostFilter HostFilter = new HostFilter();
        public PortFilter PortFilter = new PortFilter();

        public bool IsEmpty()
        {
            return ProtocolFilter.Protocols.Count == 0 && HostFilter.Hosts.Count == 0 && PortFilter.Ports.Count == 0;
        }
    }

    public class ProtocolFilter
    {
        public List<byte> Protocols = new List<byte>();

        public bool IsValid(byte protocol)
        {
            return Protocols.Count == 0 || Protocols.Contains(protocol);
        }
    }

    /// <summary>
    /// A record passes when its source or its destination address is listed.
    /// </summary>
    public class HostFilter
    {
        public List<uint> Hosts = new List<uint>();

        public bool IsValid(uint srcAddr, uint dstAddr)
        {
            return Hosts.Count == 0 || Hosts.Contains(srcAddr) || Hosts.Contains(dstAddr);
        }
    }

    /// <summary>
    /// A record passes when its source or its destination port is listed.
    /// </summary>
    public class PortFilter
    {
        public List<ushort> Ports = new List<ushort>();

        public bool IsValid(ushort srcPort, ushort dstPort)
        {
            return Ports.Count == 0 || Ports.Contains(srcPort) || Ports.Contains(dstPort);
        }
    }
}
