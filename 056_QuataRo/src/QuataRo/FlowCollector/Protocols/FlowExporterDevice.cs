using System.Net;

namespace QuataRo.FlowCollector.Protocols
{
    /// <summary>
    /// The device a flow came from: the packet's source address and the id the device gives
    /// itself in the packet (v9 source id, IPFIX observation domain, v5 engine id).
    /// </summary>
    public struct FlowExporterDevice
    {
        public uint ID;
        public IPAddress Address;

        public FlowExporterDevice(uint id, IPAddress address)
        {
            ID = id;
            Address = address;
        }

        public override string ToString()
        {
            return string.Format("{0} ({1})", Address, ID);
        }
    }
}
