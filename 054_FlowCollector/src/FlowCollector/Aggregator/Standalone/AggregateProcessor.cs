using System;
using System.Collections.Generic;
using QuataRo.FlowCollector.Protocols;

namespace FlowCollector.Aggregator.Standalone
{
    /// <summary>
    /// Merges a flow record into a buffered record with the same key: the byte, packet and flow
    /// counters are added, every other field of the buffered record is kept.
    /// </summary>
    public static class AggregateProcessor
    {
        private static readonly TemplateType[] SummedFields =
        {
            TemplateType.IN_BYTES, TemplateType.IN_PKTS, TemplateType.OUT_BYTES, TemplateType.OUT_PKTS,
            TemplateType.FLOWS, TemplateType.IN_PERMANENT_BYTES, TemplateType.IN_PERMANENT_PKTS
        };

        public static void Aggregate(FlowRecord target, FlowRecord source)
        {
            foreach (TemplateType field in SummedFields)
            {
                TryAggregateField(target.Fields, source.Fields, field, AggregationType.Sum);
            }
        }

        /// <summary>
        /// Combines one field of source into target. A field that only source has is copied; the
        /// sum keeps the width of the target's field unless it no longer fits, then it takes 8
        /// bytes. Values are big-endian, as they came in the packet.
        /// </summary>
        public static void TryAggregateField(Dictionary<TemplateType, byte[]> target, Dictionary<TemplateType, byte[]> source, TemplateType field, AggregationType type)
        {
            byte[] added;
            if (type == AggregationType.None || !source.TryGetValue(field, out added) || added == null)
                return;

            byte[] current;
            if (!target.TryGetValue(field, out current) || current == null || current.Length == 0)
            {
                target[field] = (byte[])added.Clone();
                return;
            }

            ulong sum = unchecked(ToUInt64(current) + ToUInt64(added));
            int width = current.Length >= 8 || (sum >> (8 * current.Length)) == 0 ? current.Length : 8;
            byte[] result = new byte[width];
            for (int i = width - 1; i >= 0 && i >= width - 8; i--)
            {
                result[i] = (byte)sum;
                sum >>= 8;
            }
            target[field] = result;
        }

        private static ulong ToUInt64(byte[] value)
        {
            ulong result = 0;
            for (int i = Math.Max(0, value.Length - 8); i < value.Length; i++)
            {
                result = (result << 8) | value[i];
            }
            return result;
        }
    }
}
