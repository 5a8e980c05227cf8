using System;
using System.Collections.Generic;
using System.Globalization;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading;
using IPCollector;
using QuataRo.FlowCollector.Protocols;
using QuataRo.FlowCollector.Protocols.FlowRecordExtensions;

namespace FlowCollector
{
    /// <summary>
    /// Listens for flow packets on the profile's UDP ports, parses them and puts the records that
    /// pass the filter into the flows storage the aggregator reads. Packets are taken only from the
    /// active flow sources; an exporter not yet listed is added to the profile as inactive and
    /// the profile is saved, so that an operator can switch it on.
    /// </summary>
    public class Collector
    {
        private readonly FlowsStorage storage;
        private readonly List<FlowUDPServer> servers = new List<FlowUDPServer>();
        private readonly FlowReader reader = new FlowReader();

        public FlowCollectorConfig Configuration { get; set; }

        public List<IPAddress> AllowedFlowSources { get; set; } = new List<IPAddress>();

        /// <summary>Raised after the collector changed the profile (a new flow source).</summary>
        public event EventHandler SaveConfiguration;

        public Collector(FlowsStorage storage, ManualResetEvent mevent)
        {
            this.storage = storage;
            reader.Filter = new FlowFilter();
        }

        public void Start()
        {
            reader.RespectTimeZone = Configuration.RespectTimeZone;
            Logger.Status(Messages.CollectorNetFlowFilteringStatus, reader.Filter.IsEmpty() ? Messages.Disabled : Messages.Enabled);

            foreach (string item in Configuration.Ports.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                FlowUDPServer server = new FlowUDPServer(int.Parse(item, CultureInfo.InvariantCulture));
                server.DataArrival += Server_DataArrival;
                server.Start();
                servers.Add(server);
                Logger.Status("Listening for flows on UDP port {0}", server.Port);
            }
        }

        public void Stop()
        {
            foreach (FlowUDPServer server in servers)
            {
                server.DataArrival -= Server_DataArrival;
                server.Stop();
            }
            servers.Clear();
        }

        private void Server_DataArrival(UDPPacketBuffer buffer)
        {
            IPAddress source = ((IPEndPoint)buffer.RemoteEndPoint).Address;

            if (!AllowedFlowSources.Contains(source))
            {
                AddFlowSource(source);
                return;
            }

            List<FlowRecord> records;
            GCHandle handle = GCHandle.Alloc(buffer.Data, GCHandleType.Pinned);
            try
            {
                records = reader.ParseFlowPacket(handle.AddrOfPinnedObject(), buffer.DataLength, source);
            }
            finally
            {
                handle.Free();
            }

            foreach (FlowRecord record in records)
            {
                if (reader.Filter.TestPacket(record))
                    storage.AddRecord(record);
            }
        }

        private void AddFlowSource(IPAddress source)
        {
            string address = source.ToString();
            lock (Configuration.FlowSources)
            {
                if (Configuration.FlowSources.Exists(x => x.Address == address)) return;
                Configuration.FlowSources.Add(new FlowSource() { Address = address, Description = string.Empty, IsActive = false });
            }
            Logger.Warning(string.Format("Packets from {0} dropped: it is not an active flow source of this profile.", address));
            if (SaveConfiguration != null) SaveConfiguration(this, EventArgs.Empty);
        }
    }
}
