using System;
using System.Runtime.InteropServices;

namespace QuataRo.FlowCollector.Protocols.Sflow.Structures
{
    // Counter object formats:
    enum CounterVersion : ushort
    {
        /// <summary>
        /// Values are the sFlow counter record type codes and must stay unchanged to match the wire
        /// format.
        /// </summary>
        GenericCounter = 1,
        EthernetCounter = 2,
        TokenringCounter = 3,
        FDDICounter = 4,
        VGCounter = 5,
        WANCounter = 6,
        VlanCounter = 7
    }

    // Standard counter objects
    // sFlow Version 5
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct V5CounterSampleHeader
    {
        /// <summary>
        /// All fields are 32-bit; with Pack = 1 the header is exactly 20 bytes, in wire order.
        /// </summary>
        public uint counterType;
        public uint sampleLength;
        public uint sequenceNumber;
        public uint sourceId;
        public uint numRecords; // of samples
    }

    /// <summary>
    /// An 8-byte type and length pair preceding each record, letting unknown record types be
    /// skipped by length.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct sFlowSampleDataHeader
    {
        public uint counterType;
        public uint sampleLength;
    }

    /// <summary>
    /// Field order and widths define the wire layout; reordering or resizing any field shifts every
    /// field after it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct sfcGeneric_Counter
    {
        // if_index   as  specified
        //   RFC2233.ifTable.ifEntry.ifIndex #5
        public uint ifIndex;

        // if_type  as specified by
        //   RFC2233.ifTable.ifEntry.ifType #9 
        public uint ifType;

        // if_speed  as specified by
        //    RFC2233.ifTable.ifEntry.ifSpeed #14
        public ulong ifSpeed;

        // dir  port's duplex setting
        public uint ifDirection;

        // port's current link status.
        //   Extended form of if_OperStatus
        public uint ifStatus;

        // if_in_octets as specified in RFC2233.ifTable.ifEntry.ifInOctets #10
        public ulong ifInOctets;

        // as RFC2233.ifTable.ifEntry.ifInUcastPkts
        // As #11
        public uint ifInUcastPkts;

        // as RFC2233.ifX.ifXTable.ifXEntry.ifInMulticastPkts #2
        public uint ifInMulticastPkts;

        // as RFC2233.ifX.ifXTable.ifXEntry.ifInBroadcastPkts
        public uint ifInBroadcastPkts;

        // if_in_discards as RFC2233.ifTable.ifEntry.ifInDiscards #13
        public uint ifInDiscards;

        // as RFC2233.ifTable.ifEntry.ifInErrors #14
        public uint ifInErrors;

        // as  RFC2233.ifTable.ifEntry.ifInUnknownProtos #15
        public uint ifInUnknownProtos;

        // if_out_octets  as specified in
        //   RFC2233.ifTable.ifEntry.ifOutOctets #16
        public ulong ifOutOctets;

        // if_out_ucast_packets as
        // RFC2233.ifTable.ifEntry.ifOutUcastPkts #17
        public uint ifOutUcastPkts;

        // as RFC2233.ifX.ifXTable.ifXEntry.ifOutMulticastPkts #4
        public uint ifOutMulticastPkts;

        // as RFC2233.ifX.ifXTable.ifXEntry.ifOutBroadcastPkts #4
        public uint ifOutBroadcastPkts;

        // as RFC2233.ifTable.ifEntry.ifOutDiscards #19
        public uint ifOutDiscards;

        // RFC2233.ifTable.ifEntry.ifOutErrors #20
        public uint ifOutErrors;

        // as RFC2233.ifX.ifXTable.ifXEntry.ifPromiscuousMode
        public uint ifPromiscuousMode;
    }

    /// <summary>
    /// Wraps only the generic counters, so it has the same size and layout as the generic block.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct sfcFDDI_Counter
    {
        public sfcGeneric_Counter generic;		// media-specific counters
    }

    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct sfcWAN_Counter
    {
        public sfcGeneric_Counter generic; // media-specific counters
    }

    // VLAN Counts
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct sfcVlan_Counter
    {
        /// <summary>
        /// Mixes 32- and 64-bit fields; Pack = 1 keeps octets at offset 4 with no padding, for 32
        /// bytes total.
        /// </summary>
        public uint vlan_id;
        public ulong octets;
        public uint ucastPkts;
        public uint multicastPkts;
        public uint broadcastPkts;
        public uint discards;		/* dropped because not listening */
    }

    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct Counter_Header
    {
        /// <summary>
        /// Same 8-byte shape as sFlowSampleDataHeader.
        /// </summary>
        public uint sampleType;
        public uint counterLength;
    }
}
