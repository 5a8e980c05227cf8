/*
 * Runs the collector and the standalone aggregator in the same process against a loopback UDP
 * port, then checks what they produce. FreePort picks the port, and Send writes each built Packet
 * to it as one datagram. The first test polls the text file that the aggregator's storage writes
 * until the aggregated lines appear. Both components are built on one FlowsStorage and one
 * ManualResetEvent. The second test leaves AllowedFlowSources unset and checks that the exporter's
 * packets are dropped while the exporter is recorded as an inactive flow source.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using FlowCollector.Aggregator;
using FlowCollector.Aggregator.Standalone;
using IPCollector;
using QuataRo.FlowCollector.Protocols;
using QuataRo.FlowCollector.Storage;
using QuataRo.Shared.Extensions;
using Xunit;

namespace FlowCollector.Tests
{
    public class CollectorTests
    {
        /// <summary>
        /// Binds loopback port 0 so the system picks a free port, reads the number back, and
        /// releases the port when the probe is disposed; the collector then binds it by number.
        /// </summary>
        private static int FreePort()
        {
            using (var probe = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
                return ((IPEndPoint)probe.Client.LocalEndPoint).Port;
        }

        private static void Send(int port, params Packet[] packets)
        {
            // All packets go through one client, one datagram per Packet, in the order given.
            using (var client = new UdpClient())
                foreach (var p in packets)
                {
                    var data = p.ToArray();
                    client.Send(data, data.Length, new IPEndPoint(IPAddress.Loopback, port));
                }
        }

        private static string Ip(string address) => AddressHelpers.StringToIPV4(address).ToString();

        [Fact]
        public void FlowsSentToTheUdpPortReachTheFileStorageAggregatedByTheirKey()
        {
            // A fresh folder under the temp path keeps runs apart; the finally block deletes it
            // whole.
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            string file = Path.Combine(folder, "flows.txt");
            int port = FreePort();
            // The aggregation key is the source and destination address only, so records that
            // differ only in ports fold together. Each aggregate becomes one text line with the
            // four placeholders joined by semicolons.
            var options = new StandaloneAggregatorConfiguration
            {
                AggregateKeyFields = new List<string> { "IPV4_SRC_ADDR", "IPV4_DST_ADDR" },
                Storage = new StorageProperties
                {
                    Type = StorageType.TextFile,
                    ConnectionString = file,
                    CommandText = "$IPV4_SRC_ADDR;$IPV4_DST_ADDR;$IN_BYTES;$OUT_BYTES",
                    Fields = new List<int> { 8, 12, 1, 23 }
                }
            };
            // The aggregator options travel as XML inside the collector configuration.
            var config = new FlowCollectorConfig { Ports = port.ToString(), DatabaseFlushInterval = 3000, RespectTimeZone = false, AggregatorSpecialOptions = options.ToXml() };
            var storage = new FlowsStorage();
            var mevent = new ManualResetEvent(false);
            // Loopback is allowed as a flow source; without it the packets are dropped, as the
            // second test shows.
            var collector = new Collector(storage, mevent) { Configuration = config, AllowedFlowSources = new List<IPAddress> { IPAddress.Loopback } };
            var aggregator = new StandaloneAggregator(storage, mevent) { Configuration = config };
            collector.Start();
            aggregator.Start();
            try
            {
                // Expected sums: 1000 + 700 = 1700 for the first two v5 records (ports 1234 and
                // 1235 differ but are not in the key), 50 for the third v5 record, 300 + 200 = 500
                // for the v9 pair and 5000 for the single IPFIX record, which makes four lines.
                Send(port,
                    Packet.V5(("10.0.0.1", "192.168.1.2", 1234, 80, 1000), ("10.0.0.1", "192.168.1.2", 1235, 80, 700), ("10.0.0.9", "192.168.1.2", 1236, 80, 50)),
                    Packet.V9(("172.16.0.1", "8.8.8.8", 300), ("172.16.0.1", "8.8.8.8", 200)),
                    Packet.Ipfix(("10.1.1.1", "10.2.2.2", 5000)));

                string[] lines = new string[0];
                // Polls every 100 ms for up to 200 rounds, about 20 seconds, and stops once four
                // lines are read; an IOException while the file is busy is ignored and the next
                // round tries again.
                for (int i = 0; i < 200 && lines.Length < 4; i++)
                {
                    Thread.Sleep(100);
                    try { if (File.Exists(file)) lines = File.ReadAllLines(file); } catch (IOException) { }
                }

                // V5 byte counts are expected in the $OUT_BYTES column with $IN_BYTES at 0, while
                // the v9 and IPFIX template's IN_BYTES fills $IN_BYTES. Ip renders each expected
                // address through StringToIPV4 and ToString, and the lines are sorted ordinally so
                // the order in which aggregates are written does not matter.
                Assert.Equal(new[]
                {
                    $"{Ip("10.0.0.1")};{Ip("192.168.1.2")};0;1700",
                    $"{Ip("10.0.0.9")};{Ip("192.168.1.2")};0;50",
                    $"{Ip("10.1.1.1")};{Ip("10.2.2.2")};5000;0",
                    $"{Ip("172.16.0.1")};{Ip("8.8.8.8")};500;0",
                }, lines.OrderBy(x => x, StringComparer.Ordinal).ToArray());
            }
            finally
            {
                // Both are stopped even when an assertion fails; the folder delete swallows any
                // error so the cleanup cannot hide the test's own failure.
                collector.Stop();
                aggregator.Stop();
                try { Directory.Delete(folder, true); } catch { }
            }
        }

        [Fact]
        public void PacketsOfAnExporterThatIsNoActiveSourceAreDroppedAndTheExporterIsListed()
        {
            int port = FreePort();
            var config = new FlowCollectorConfig { Ports = port.ToString() };
            var storage = new FlowsStorage();
            // AllowedFlowSources is left unset, so loopback is not an allowed source here.
            var collector = new Collector(storage, new ManualResetEvent(false)) { Configuration = config };
            var saved = new ManualResetEvent(false);
            // The test waits on SaveConfiguration to know the new exporter has been recorded.
            collector.SaveConfiguration += (s, e) => saved.Set();
            collector.Start();
            try
            {
                Send(port, Packet.V5(("10.0.0.1", "192.168.1.2", 1234, 80, 1000)));

                // The test allows five seconds for SaveConfiguration. After that, nothing may have
                // reached the storage, and config.FlowSources must hold exactly the loopback
                // exporter, marked inactive.
                Assert.True(saved.WaitOne(5000));
                Assert.Equal(0, storage.RecordsCount);
                FlowSource source = Assert.Single(config.FlowSources);
                Assert.Equal("127.0.0.1", source.Address);
                Assert.False(source.IsActive);
            }
            finally
            {
                collector.Stop();
            }
        }
    }
}
