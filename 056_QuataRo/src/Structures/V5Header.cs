using System;

namespace Structures
{
    // all field names are based 4byte_nNomenclature@Offset
    //   Uses Pack = 1 to avoid memory alignment when copying to a struct.
    // http://www.cisco.com/c/en/us/td/docs/ios/solutions_docs/netflow/nfwhite.html
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 1)]
    public struct V5Header
    {
        /// <summary>
        /// Field order and sizes fix a 20-byte layout: four 4-byte values at offsets 0, 4, 8 and
        /// 12, then single bytes at 16 and 17 and a 2-byte value at 18. Reordering or resizing any
        /// field shifts every later offset.
        /// </summary>
        public uint _1_sysUptime_4b;        // Start of switch 4-Byte integer representing hte current time since device booted, in milliseconds 
        public uint _2_unix_secs_4b;        // Current seconds since 0000 Jan 1, 1970.
        public uint _3_unix_nsecs_4b;       // Nanoseconds since the seconds in the previous parameter.
        public uint _4_flow_sequence_4b;    // A sequence state count to identify missing packets.
        public byte _5_engine_type_b;       // Specifies the flow-switching engine type. 
        public byte _6_engine_id_b;         // This value identifies the slot number of the flow-switching engine. 
        public ushort _7_reserved_2b;       // A bit-mask that specifies in which interfaces either random early detection (RED) or WRED is enabled.
    }
}
