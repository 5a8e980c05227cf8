namespace QuataRo.FlowCollector.Protocols
{
    using IntPtrExtensions;
    using QuataRo.FlowCollector.Shared.Sys;
    using System;
    using System.Collections.Generic;
    using System.Net;
    using System.Runtime.InteropServices;

    public class NetFlowV5Reader
    {
        /// <summary>
        /// The 48-byte v5 record: each field in packet order with its length; type 0 marks padding.
        /// Packets and octets are stored as the OUT counters.
        /// </summary>
        private static readonly KeyValuePair<TemplateType, ushort>[] RecordLayout =
        {
            new KeyValuePair<TemplateType, ushort>(TemplateType.IPV4_SRC_ADDR, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.IPV4_DST_ADDR, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.IPV4_NEXT_HOP, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.INPUT_SNMP, 2),
            new KeyValuePair<TemplateType, ushort>(TemplateType.OUTPUT_SNMP, 2),
            new KeyValuePair<TemplateType, ushort>(TemplateType.OUT_PKTS, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.OUT_BYTES, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.FIRST_SWITCHED, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.LAST_SWITCHED, 4),
            new KeyValuePair<TemplateType, ushort>(TemplateType.L4_SRC_PORT, 2),
            new KeyValuePair<TemplateType, ushort>(TemplateType.L4_DST_PORT, 2),
            new KeyValuePair<TemplateType, ushort>(0, 1),
            new KeyValuePair<TemplateType, ushort>(TemplateType.TCP_FLAGS, 1),
            new KeyValuePair<TemplateType, ushort>(TemplateType.PROTOCOL, 1),
            new KeyValuePair<TemplateType, ushort>(TemplateType.SRC_TOS, 1),
            new KeyValuePair<TemplateType, ushort>(TemplateType.SRC_AS, 2),
            new KeyValuePair<TemplateType, ushort>(TemplateType.DST_AS, 2),
            new KeyValuePair<TemplateType, ushort>(TemplateType.SRC_MASK, 1),
            new KeyValuePair<TemplateType, ushort>(TemplateType.DST_MASK, 1),
            new KeyValuePair<TemplateType, ushort>(0, 2)
        };

        private const int RecordSize = 48;

        /// <summary>
        /// Parses the v5 header that follows version and count, then hdr.Count records.
        /// </summary>
        /// <param name="intptrBuff">Pointer just past version and count.</param>
        /// <param name="hdr">Version and record count, in host order.</param>
        /// <param name="remAddr">Address the packet came from.</param>
        /// <param name="RespectTimeZone">True to convert the export time to local time.</param>
        public static List<FlowRecord> ParsePacket(IntPtr intptrBuff, Structures.NetFlowHeader hdr, IPAddress remAddr, bool RespectTimeZone)
        {
            List<FlowRecord> flows = new List<FlowRecord>(hdr.Count);

            Structures.V5Header v5hdr = intptrBuff.ElementAt<Structures.V5Header>();
            intptrBuff = intptrBuff.Increment<Structures.V5Header>();
            uint unixSecs = v5hdr._2_unix_secs_4b.reverseByteOrder();
            FlowExporterDevice device = new FlowExporterDevice(v5hdr._6_engine_id_b, remAddr);

            for (int i = 0; i < hdr.Count; i++)
            {
                FlowRecord rec = new FlowRecord(FlowVersionEnum.NetFlowV5);
                IntPtr field = intptrBuff;
                foreach (var item in RecordLayout)
                {
                    if (item.Key != 0)
                        FlowReader.insertRecordField(field, rec, item.Key, item.Value);
                    field = field.Increment(item.Value);
                }
                rec.SetItemDate(unixSecs, RespectTimeZone);
                rec.FlowExporter = device;
                flows.Add(rec);
                intptrBuff = intptrBuff.Increment(RecordSize);
            }

            return flows;
        }
    }
}
