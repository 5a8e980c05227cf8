/*
 * Writes a packet into a byte list. U16 keeps only the low 16 bits, high byte first, and U32 and
 * U64 are built from two halves, high half first: U32(0x01020304) gives 01 02 03 04. Parse hands
 * the finished array to FlowReader through a pointer.
 */
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using QuataRo.FlowCollector.Protocols;

namespace QuataRo.FlowCollector.Protocols.Tests
{
    /// <summary>Writes a flow packet byte by byte, numbers in network order.</summary>
    internal class PacketBuilder
    {
        private readonly List<byte> bytes = new List<byte>();

        public int Length => bytes.Count;

        public PacketBuilder U8(int v) { bytes.Add((byte)v); return this; }
        public PacketBuilder U16(int v) { bytes.Add((byte)(v >> 8)); bytes.Add((byte)v); return this; }
        public PacketBuilder U32(uint v) { U16((int)(v >> 16)); return U16((int)(v & 0xFFFF)); }
        public PacketBuilder U64(ulong v) { U32((uint)(v >> 32)); return U32((uint)v); }
        public PacketBuilder IP(string a) { bytes.AddRange(IPAddress.Parse(a).GetAddressBytes()); return this; }
        public PacketBuilder Zero(int n) { for (int i = 0; i < n; i++) bytes.Add(0); return this; }

        public byte[] ToArray() => bytes.ToArray();

        public static List<FlowRecord> Parse(FlowReader reader, byte[] packet, string from = "192.0.2.10")
        {
            // Pinning stops the garbage collector from moving the array while ParseFlowPacket
            // reads it through the raw address. The finally frees the handle even when parsing
            // throws.
            GCHandle handle = GCHandle.Alloc(packet, GCHandleType.Pinned);
            try
            {
                return reader.ParseFlowPacket(handle.AddrOfPinnedObject(), packet.Length, IPAddress.Parse(from));
            }
            finally
            {
                handle.Free();
            }
        }
    }
}
