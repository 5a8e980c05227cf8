/*
 * Builds NetFlow v5, NetFlow v9 and IPFIX packets byte by byte, parses them with FlowReader
 * through PacketBuilder.Parse and checks the FlowRecord fields that come out. Template-based
 * formats need a template before the data that uses it, so the v9 tests keep one reader across
 * Parse calls. One test shows that the sender address passed to Parse is part of the template
 * lookup.
 */
using System;
using System.Net;
using QuataRo.FlowCollector.Protocols;
using Xunit;

namespace QuataRo.FlowCollector.Protocols.Tests
{
    public class FlowReaderTests
    {
        /// <summary>
        /// Seconds since 1970, written into every header. The RecordDate asserts compare with
        /// ExportDate, which carries no time-zone shift.
        /// </summary>
        private const uint ExportTime = 1700000000;
        private static readonly DateTime ExportDate = new DateTime(1970, 1, 1).AddSeconds(ExportTime);

        /// <summary>
        /// A fresh reader per call, so no template survives from another test.
        /// </summary>
        private static FlowReader NewReader() => new FlowReader { RespectTimeZone = false, Filter = new FlowFilter() };

        private static PacketBuilder V5Record(PacketBuilder p, string src, string dst, int srcPort, int dstPort, uint packets, uint octets)
        {
            // One 48-byte v5 record: three addresses, the interfaces, packets, octets, first and
            // last uptime, ports, a pad byte, TCP flags, protocol, ToS, two AS numbers, two masks
            // and two pad bytes.
            return p.IP(src).IP(dst).IP("10.0.0.254").U16(3).U16(4).U32(packets).U32(octets).U32(1000).U32(5000)
                .U16(srcPort).U16(dstPort).U8(0).U8(0x18).U8(6).U8(0x10).U16(64512).U16(64513).U8(24).U8(16).Zero(2);
        }

        [Fact]
        public void NetFlowV5PacketGivesItsRecords()
        {
            // The 24-byte v5 header: version, count 2 for the two records below, uptime, export
            // seconds, nanoseconds, sequence 77, engine type, engine ID 7 and sampling.
            var p = new PacketBuilder().U16(5).U16(2).U32(123456).U32(ExportTime).U32(0).U32(77).U8(0).U8(7).U16(0);
            V5Record(p, "10.0.0.1", "192.168.1.2", 1234, 80, 10, 1500);
            V5Record(p, "10.0.0.2", "192.168.1.3", 5555, 443, 3, 180);

            var flows = PacketBuilder.Parse(NewReader(), p.ToArray());

            Assert.Equal(2, flows.Count);
            FlowRecord r = flows[0];
            Assert.Equal(FlowVersionEnum.NetFlowV5, r.Version);
            Assert.Equal("10.0.0.1", r.srcIP);
            Assert.Equal("192.168.1.2", r.dstIP);
            Assert.Equal("10.0.0.254", AddressHelpers.IPv4ToString(r.NextHopIP));
            Assert.Equal((ushort)3, r.InputInterfaceID);
            Assert.Equal((ushort)4, r.OutputInterfaceID);
            Assert.Equal(10u, r.OutPKTS);
            Assert.Equal(1500ul, r.outBytes);
            Assert.Equal((ushort)1234, r.SrcPort);
            Assert.Equal((ushort)80, r.DstPort);
            Assert.Equal((byte)6, r.ProtocolID);
            Assert.Equal((byte)0x10, r.TypeOfService);
            Assert.Equal((byte)24, r.ipv4SrcMask);
            Assert.Equal((byte)16, r.ipv4DstMask);
            Assert.Equal(64512u, r.GetFieldUInt32(TemplateType.SRC_AS));
            // First 1000 and last 5000 ms of uptime: 5000 - 1000 = 4000 ms, read back as 4
            // seconds.
            Assert.Equal(4u, r.GetDeltaSeconds());
            Assert.Equal(ExportDate, r.RecordDate);
            Assert.Equal("192.0.2.10", r.ExporterAddress);
            // The exporter ID is the engine ID byte 7, not the sequence number 77.
            Assert.Equal(7u, r.FlowExporter.ID);
            Assert.Equal("10.0.0.2", flows[1].srcIP);
            Assert.Equal((ushort)443, flows[1].DstPort);
            Assert.Equal(180ul, flows[1].outBytes);
        }

        private static PacketBuilder TemplateFields(PacketBuilder p)
        {
            // IPV4_SRC_ADDR 4, IPV4_DST_ADDR 4, L4_SRC_PORT 2, L4_DST_PORT 2, PROTOCOL 1, IN_BYTES 8, IN_PKTS 4: 25 bytes a record
            return p.U16(8).U16(4).U16(12).U16(4).U16(7).U16(2).U16(11).U16(2).U16(4).U16(1).U16(1).U16(8).U16(2).U16(4);
        }

        private static PacketBuilder DataRecord(PacketBuilder p, string src, string dst, int srcPort, int dstPort, ulong octets, uint packets)
        {
            return p.IP(src).IP(dst).U16(srcPort).U16(dstPort).U8(17).U64(octets).U32(packets);
        }

        [Fact]
        public void NetFlowV9TemplateReadsItsDataHereAndInLaterPackets()
        {
            var reader = NewReader();
            // A 20-byte v9 header with count 3 (one template and two records) and source ID 42.
            // Then comes template flowset 0 of length 36: 4 header bytes, 4 for template ID 256
            // and field count 7, and 7 fields of 4 bytes.
            var p = new PacketBuilder().U16(9).U16(3).U32(5000).U32(ExportTime).U32(1).U32(42)
                .U16(0).U16(4 + 4 + 7 * 4).U16(256).U16(7);
            TemplateFields(p);
            // Length 56 = 4 header bytes + 2 records of 25 + 2 pad bytes, which keeps the flowset
            // a multiple of 4.
            p.U16(256).U16(4 + 2 * 25 + 2);
            // 12,000,000,000 is above the uint range, so the inBytes assert shows that all 8 bytes
            // of the count are read.
            DataRecord(p, "172.16.0.1", "8.8.8.8", 5353, 53, 3000000000UL * 4, 12);
            DataRecord(p, "172.16.0.2", "8.8.4.4", 5354, 53, 64, 1);
            p.Zero(2);

            var flows = PacketBuilder.Parse(reader, p.ToArray());

            Assert.Equal(2, flows.Count);
            Assert.Equal(FlowVersionEnum.NetflowV9, flows[0].Version);
            Assert.Equal("172.16.0.1", flows[0].srcIP);
            Assert.Equal("8.8.8.8", flows[0].dstIP);
            Assert.Equal((ushort)5353, flows[0].SrcPort);
            Assert.Equal((ushort)53, flows[0].DstPort);
            Assert.Equal((byte)17, flows[0].ProtocolID);
            Assert.Equal(12000000000UL, flows[0].inBytes);
            Assert.Equal(12u, flows[0].InPKTS);
            Assert.Equal(42u, flows[0].FlowExporter.ID);
            Assert.Equal(ExportDate, flows[0].RecordDate);
            Assert.Equal("172.16.0.2", flows[1].srcIP);
            Assert.Equal(64ul, flows[1].inBytes);

            // This packet holds no template. Its one record, 29 = 4 + 25 bytes, decodes only
            // through template 256, which the same reader kept for source ID 42.
            var later = new PacketBuilder().U16(9).U16(1).U32(6000).U32(ExportTime + 60).U32(2).U32(42).U16(256).U16(4 + 25);
            DataRecord(later, "172.16.0.3", "1.1.1.1", 40000, 443, 900, 2);
            flows = PacketBuilder.Parse(reader, later.ToArray());

            Assert.Single(flows);
            Assert.Equal("172.16.0.3", flows[0].srcIP);
            Assert.Equal(900ul, flows[0].inBytes);
        }

        [Fact]
        public void NetFlowV9DataIsDroppedUntilItsTemplateCameFromThatExporter()
        {
            var reader = NewReader();
            var template = new PacketBuilder().U16(9).U16(1).U32(5000).U32(ExportTime).U32(1).U32(42).U16(0).U16(4 + 4 + 7 * 4).U16(256).U16(7);
            PacketBuilder.Parse(reader, TemplateFields(template).ToArray(), "192.0.2.10");

            var data = new PacketBuilder().U16(9).U16(1).U32(6000).U32(ExportTime).U32(2).U32(42).U16(256).U16(4 + 25);
            DataRecord(data, "172.16.0.3", "1.1.1.1", 40000, 443, 900, 2);

            // The same bytes and source ID sent from another address find no template and are
            // dropped, while the template's own address gets the record.
            Assert.Empty(PacketBuilder.Parse(reader, data.ToArray(), "192.0.2.99"));
            Assert.Single(PacketBuilder.Parse(reader, data.ToArray(), "192.0.2.10"));
        }

        [Fact]
        public void IpfixTemplateAndDataSetsGiveTheirRecords()
        {
            // A 16-byte IPFIX header: version, length 0, export seconds, sequence 9 and domain 5.
            // Template set ID 2 then holds template 300 with the same fields as the v9 test.
            var p = new PacketBuilder().U16(10).U16(0).U32(ExportTime).U32(9).U32(5)
                .U16(2).U16(4 + 4 + 7 * 4).U16(300).U16(7);
            TemplateFields(p);
            p.U16(300).U16(4 + 25);
            DataRecord(p, "10.1.1.1", "10.2.2.2", 1000, 2000, 5000, 5);
            // A second data set with its own header, so two sets in one message give two flows.
            p.U16(300).U16(4 + 25);
            DataRecord(p, "10.1.1.3", "10.2.2.4", 1001, 2001, 7000, 7);

            var flows = PacketBuilder.Parse(NewReader(), p.ToArray());

            Assert.Equal(2, flows.Count);
            Assert.Equal(FlowVersionEnum.IPFIX, flows[0].Version);
            Assert.Equal("10.1.1.1", flows[0].srcIP);
            Assert.Equal("10.2.2.2", flows[0].dstIP);
            Assert.Equal((ushort)1000, flows[0].SrcPort);
            Assert.Equal((ushort)2000, flows[0].DstPort);
            Assert.Equal(5000ul, flows[0].inBytes);
            Assert.Equal(5u, flows[0].InPKTS);
            Assert.Equal(ExportDate, flows[0].RecordDate);
            Assert.Equal("192.0.2.10", flows[0].ExporterAddress);
            Assert.Equal("10.1.1.3", flows[1].srcIP);
            Assert.Equal(7000ul, flows[1].inBytes);
        }

        [Fact]
        public void UnknownVersionGivesNoRecords()
        {
            // Version 7 is none of 5, 9 or 10.
            var p = new PacketBuilder().U16(7).U16(1).Zero(40);
            Assert.Empty(PacketBuilder.Parse(NewReader(), p.ToArray()));
        }
    }
}
