/*
 * Builds NetFlow v5, v9 and IPFIX export packets by appending big-endian fields to one byte list,
 * so the collector tests can send exact datagrams. Each static builder writes a header and then
 * its records. The v9 and IPFIX builders send one template for source, destination and an 8-byte
 * IN_BYTES, followed by a data set that uses it.
 */
using System.Collections.Generic;
using System.Net;

namespace FlowCollector.Tests
{
    /// <summary>Flow packets written byte by byte, numbers in network order.</summary>
    internal class Packet
    {
        private readonly List<byte> bytes = new List<byte>();

        public Packet U8(int v) { bytes.Add((byte)v); return this; }
        /// <summary>
        /// Writes the high byte first. U32 and U64 are built from two halves of the next smaller
        /// size, so every number comes out in network order.
        /// </summary>
        public Packet U16(int v) { bytes.Add((byte)(v >> 8)); bytes.Add((byte)v); return this; }
        public Packet U32(uint v) { U16((int)(v >> 16)); return U16((int)(v & 0xFFFF)); }
        public Packet U64(ulong v) { U32((uint)(v >> 32)); return U32((uint)v); }
        /// <summary>
        /// An IPv4 address adds its 4 bytes.
        /// </summary>
        public Packet IP(string a) { bytes.AddRange(IPAddress.Parse(a).GetAddressBytes()); return this; }
        public Packet Zero(int n) { for (int i = 0; i < n; i++) bytes.Add(0); return this; }
        public byte[] ToArray() => bytes.ToArray();

        public const uint ExportTime = 1700000000;

        public Packet V5Record(string src, string dst, int srcPort, int dstPort, uint octets)
        {
            // Writes one 48-byte v5 record: next hop zero, interfaces 1 and 2, one packet, the
            // octets, times 0 and 1000, the ports, protocol 6 (TCP), and zeros for TOS, AS
            // numbers, masks and padding.
            return IP(src).IP(dst).IP("0.0.0.0").U16(1).U16(2).U32(1).U32(octets).U32(0).U32(1000)
                .U16(srcPort).U16(dstPort).U8(0).U8(0).U8(6).U8(0).U16(0).U16(0).U8(0).U8(0).Zero(2);
        }

        public static Packet V5(params (string src, string dst, int srcPort, int dstPort, uint octets)[] records)
        {
            // The 24-byte v5 header holds version, record count, uptime, export seconds,
            // nanoseconds, sequence, engine type and id, and sampling.
            var p = new Packet().U16(5).U16(records.Length).U32(0).U32(ExportTime).U32(0).U32(0).U8(0).U8(0).U16(0);
            foreach (var r in records) p.V5Record(r.src, r.dst, r.srcPort, r.dstPort, r.octets);
            return p;
        }

        /// <summary>Template 256 (v9) or 300 (IPFIX): source, destination, IN_BYTES (8 bytes).</summary>
        private Packet Template(int id) => U16(id).U16(3).U16(8).U16(4).U16(12).U16(4).U16(1).U16(8);

        private Packet Data(string src, string dst, ulong octets) => IP(src).IP(dst).U64(octets);

        public static Packet V9(params (string src, string dst, ulong octets)[] records)
        {
            // The count covers template plus data records. The template set has id 0 and length 4
            // + 4 + 3 × 4 = 20. The data set is a 4-byte header plus 16 bytes per record (4 + 4 +
            // 8), so two records give 36.
            var p = new Packet().U16(9).U16(1 + records.Length).U32(0).U32(ExportTime).U32(0).U32(1)
                .U16(0).U16(4 + 4 + 3 * 4).Template(256).U16(256).U16(4 + 16 * records.Length);
            foreach (var r in records) p.Data(r.src, r.dst, r.octets);
            return p;
        }

        public static Packet Ipfix(params (string src, string dst, ulong octets)[] records)
        {
            // IPFIX uses set id 2 for the template set and template id 300 for the data set; the
            // lengths follow the same sums as v9.
            var p = new Packet().U16(10).U16(0).U32(ExportTime).U32(0).U32(1)
                .U16(2).U16(4 + 4 + 3 * 4).Template(300).U16(300).U16(4 + 16 * records.Length);
            foreach (var r in records) p.Data(r.src, r.dst, r.octets);
            return p;
        }
    }
}
