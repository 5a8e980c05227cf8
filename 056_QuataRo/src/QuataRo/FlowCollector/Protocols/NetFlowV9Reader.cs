/*
 * Turns one NetFlow v9 packet into flow records by walking its flowsets in order, never past the
 * packet end. Template flowsets store field layouts in the shared catalogue under template id,
 * exporter address and source id. Data flowsets are cut into fixed-size records with the stored
 * layout, so a template must have arrived earlier in this packet or in an earlier one from the
 * same exporter. Every read and write of the shared dictionary is done under its lock.
 */
namespace QuataRo.FlowCollector.Protocols
{
    using IntPtrExtensions;
    using QuataRo.FlowCollector.Shared.Sys;
    using System;
    using System.Collections.Generic;
    using System.Net;
    using System.Runtime.InteropServices;

    public class NetFlowV9Reader
    {
        /// <summary>
        /// Parses a NetFlow v9 packet: template flowsets update the catalogue, data flowsets whose
        /// template is known become records, option templates and unknown data are skipped.
        /// </summary>
        /// <param name="intptrBuff">Pointer just past version and count.</param>
        /// <param name="intptrBuffEnd">Pointer to the end of the packet.</param>
        /// <param name="remAddr">Address the packet came from.</param>
        /// <param name="Templates">Template catalogue shared by the packets of all exporters.</param>
        /// <param name="RespectTimeZone">True to convert the export time to local time.</param>
        public static List<FlowRecord> ParsePacket(IntPtr intptrBuff, IntPtr intptrBuffEnd, IPAddress remAddr, Dictionary<TemplateKey, IpfixTemplate> Templates, bool RespectTimeZone)
        {
            List<FlowRecord> flows = new List<FlowRecord>();
            // A packet too short for the 16-byte rest of the header gives an empty list.
            if (intptrBuff.ToInt64() + Marshal.SizeOf(typeof(Structures.V9Header)) > intptrBuffEnd.ToInt64()) return flows;

            Structures.V9Header hdr = intptrBuff.ElementAt<Structures.V9Header>();
            intptrBuff = intptrBuff.Increment<Structures.V9Header>();
            uint unixSecs = hdr.unixSecs.reverseByteOrder();
            uint sourceId = hdr.sourceId.reverseByteOrder();
            uint exporterIP = remAddr.AddressToUInt();
            FlowExporterDevice device = new FlowExporterDevice(sourceId, remAddr);
            // Each flowset header is four bytes, id then length, and that length includes the
            // header.
            int setHeaderSize = Marshal.SizeOf(typeof(Structures.V9TemplateSetHeader));

            while (intptrBuff.ToInt64() + setHeaderSize <= intptrBuffEnd.ToInt64())
            {
                Structures.V9TemplateSetHeader fsHdr = intptrBuff.ElementAt<Structures.V9TemplateSetHeader>();
                ushort flowsetId = fsHdr.flowsetId.reverseByteOrder();
                ushort length = fsHdr.length.reverseByteOrder();
                // A length below the header size would never move the pointer on, and a length
                // past the end means the packet is cut short; either one ends parsing, and the
                // records read so far are still returned.
                if (length < setHeaderSize || intptrBuff.ToInt64() + length > intptrBuffEnd.ToInt64()) break;

                IntPtr setEnd = intptrBuff.Increment(length);
                IntPtr ptr = intptrBuff.Increment(setHeaderSize);

                if (flowsetId == 0)
                {
                    // One template flowset can hold several templates back to back; each needs its
                    // 4-byte header plus fieldCount 4-byte field entries inside the flowset.
                    while (ptr.ToInt64() + Marshal.SizeOf(typeof(Structures.V9TemplateHeader)) <= setEnd.ToInt64())
                    {
                        Structures.V9TemplateHeader tHdr = ptr.ElementAt<Structures.V9TemplateHeader>();
                        ushort templateId = tHdr.templateId.reverseByteOrder();
                        ushort fieldCount = tHdr.fieldCount.reverseByteOrder();
                        ptr = ptr.Increment<Structures.V9TemplateHeader>();
                        // A field list that runs past the flowset ends template parsing for this
                        // flowset; its remaining bytes are skipped when the pointer jumps to
                        // setEnd.
                        if (ptr.ToInt64() + (long)fieldCount * Marshal.SizeOf(typeof(Structures.V9TemplateField)) > setEnd.ToInt64()) break;

                        IpfixTemplate template = new IpfixTemplate(templateId);
                        for (int i = 0; i < fieldCount; i++)
                        {
                            Structures.V9TemplateField field = ptr.ElementAt<Structures.V9TemplateField>();
                            template.AddField((TemplateType)field.Type.reverseByteOrder(), field.Length.reverseByteOrder());
                            ptr = ptr.Increment<Structures.V9TemplateField>();
                        }

                        TemplateKey key = new TemplateKey() { FlowsetID = templateId, ExporterIP = exporterIP, ExporterID = sourceId };
                        lock (Templates)
                        {
                            // A template id sent again by the same exporter replaces the earlier
                            // layout, so later data is read with the new one.
                            Templates[key] = template;
                        }
                    }
                }
                else if (flowsetId > 255)
                {
                    TemplateKey key = new TemplateKey() { FlowsetID = flowsetId, ExporterIP = exporterIP, ExporterID = sourceId };
                    IpfixTemplate template;
                    bool known;
                    lock (Templates)
                    {
                        known = Templates.TryGetValue(key, out template);
                    }

                    // Data whose template has not arrived yet is dropped; the rest of the flowset
                    // after the last whole record is padding.
                    if (known && template.PduSize > 0)
                    {
                        // For example, with PduSize 20 and 47 bytes left in the flowset, two
                        // records are read and the last 7 bytes are left over.
                        while (ptr.ToInt64() + template.PduSize <= setEnd.ToInt64())
                        {
                            FlowRecord rec = new FlowRecord(FlowVersionEnum.NetflowV9);
                            IntPtr fieldPtr = ptr;
                            foreach (Structures.IpfixTemplateField field in template.GetFields())
                            {
                                FlowReader.insertRecordField(fieldPtr, rec, field.elementId, field.Length);
                                fieldPtr = fieldPtr.Increment(field.Length);
                            }
                            rec.SetItemDate(unixSecs, RespectTimeZone);
                            rec.FlowExporter = device;
                            flows.Add(rec);
                            ptr = ptr.Increment(template.PduSize);
                        }
                    }
                }

                // Moving on by the declared length instead of by the bytes consumed keeps the next
                // flowset aligned after skipped, partly read or padded flowsets.
                intptrBuff = setEnd;
            }

            return flows;
        }
    }
}
