namespace QuataRo.FlowCollector.Protocols
{
    using IntPtrExtensions;
    using QuataRo.FlowCollector.Shared.Sys;
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    public class IpfixReader
    {
        /// <summary>
        /// Parses an IPFIX record.
        /// </summary>
        /// <param name="intptrBuff">A pointer to the beginning of the record.</param>
        /// <param name="template">The template according to which the record will be parsed.</param>
        /// <returns>A record having the data read.</returns>
        public static FlowRecord GetIPFIXFlowRecord(IntPtr intptrBuff, IpfixTemplate template)
        {
            Structures.IpfixTemplateField field;
            FlowRecord rec = new FlowRecord(FlowVersionEnum.IPFIX);

            try
            {
                foreach (var item in template.GetFields())
                {
                    field = (Structures.IpfixTemplateField)item;

                    FlowReader.insertRecordField(intptrBuff, rec, field.elementId, field.Length);
                    intptrBuff = intptrBuff.Increment(field.Length);
                }//foreach field in template fields
            }
            catch (AccessViolationException)
            {
                //ignore
            }
            return rec;
        }


        /// <summary>
        /// Parses the IPFIX packet.
        /// </summary>
        /// <param name="intptrBuff">The pointer to the beginning of buffer.</param>
        /// <param name="intptrBuffEnd">The pointer to the end of buffer.</param>
        /// <param name="nfHeader">The NetFlow generic packet header.</param>
        /// <param name="remAddr">Remote IP Address</param>
        /// <param name="Templates">A reference to the templates catalogue.</param>
        /// <param name="RespectTimeZone">Set true if the FlowCollector Service 
        /// runs on a different timezone than the Netflow Exporting Device</param>
        /// <returns>A list of FlowRecords parsed from the packet.</returns>
        public static List<FlowRecord> ParsePacket(IntPtr intptrBuff, IntPtr intptrBuffEnd, Structures.NetFlowHeader nfHeader, System.Net.IPAddress remAddr, Dictionary<TemplateKey, IpfixTemplate> Templates, bool RespectTimeZone)
        {
            List<FlowRecord> flows = new List<FlowRecord>();
            if (intptrBuff.ToInt64() + Marshal.SizeOf(typeof(Structures.IpfixMessageHeader)) > intptrBuffEnd.ToInt64()) return flows;
            Structures.IpfixMessageHeader hdr = intptrBuff.ElementAt<Structures.IpfixMessageHeader>();
            intptrBuff = intptrBuff.Increment<Structures.IpfixMessageHeader>();
            hdr.exportTime = hdr.exportTime.reverseByteOrder();

            FlowExporterDevice fDevice = new FlowExporterDevice(hdr.domainId, remAddr);

            while (true)
            {
                if (intptrBuff.ToInt64() + Marshal.SizeOf(typeof(Structures.IpfixFlowsetHeader)) > intptrBuffEnd.ToInt64()) break;
                Structures.IpfixFlowsetHeader fsHdr = intptrBuff.ElementAt<Structures.IpfixFlowsetHeader>();
                intptrBuff = intptrBuff.Increment<Structures.V9TemplateSetHeader>();
                fsHdr.setId = fsHdr.setId.reverseByteOrder();
                fsHdr.setLength = fsHdr.setLength.reverseByteOrder();

                if (fsHdr.setId > 255)
                {
                    try
                    {
                        TemplateKey templKey = new TemplateKey() { FlowsetID = fsHdr.setId, ExporterIP = remAddr.AddressToUInt(), ExporterID = hdr.domainId };
                        IpfixTemplate template = null;
                        if (Templates.TryGetValue(templKey, out template))
                        {
                            int recordsCount = (template.PduSize == 0 ? 0 : fsHdr.setLength / template.PduSize);
                            IntPtr recordBuff = intptrBuff;

                            for (int i = 0; i < recordsCount; i++)
                            {
                                if (recordBuff.ToInt64() + template.PduSize > intptrBuffEnd.ToInt64()) break;

                                FlowRecord rec = GetIPFIXFlowRecord(recordBuff, template);
                                rec.SetItemDate(hdr.exportTime, RespectTimeZone);
                                rec.FlowExporter = fDevice;

                                flows.Add(rec);
                                recordBuff = recordBuff.Increment((int)template.PduSize);
                            }//if records count
                            intptrBuff = intptrBuff.Increment((int)fsHdr.setLength - Marshal.SizeOf(typeof(Structures.IpfixFlowsetHeader)));
                        }//if template exists
                        else //if template is missing, increment the buffer then discard the flows for now
                        {
                            intptrBuff = intptrBuff.Increment((int)fsHdr.setLength - Marshal.SizeOf(typeof(Structures.IpfixFlowsetHeader)));
                        }
                    }
                    catch (Exception e) { Logger.Exception(Strings.GetResString(48), e); }
                }//if data template
                else if (fsHdr.setId == 2)
                {
                    int readByteCount = Marshal.SizeOf(typeof(Structures.IpfixFlowsetHeader));
                    do
                    {
                        if (intptrBuff.ToInt64() + Marshal.SizeOf(typeof(Structures.V9TemplateHeader)) > intptrBuffEnd.ToInt64()) return flows;
                        Structures.V9TemplateHeader tHdr = intptrBuff.ElementAt<Structures.V9TemplateHeader>();
                        tHdr.templateId = tHdr.templateId.reverseByteOrder();
                        tHdr.fieldCount = tHdr.fieldCount.reverseByteOrder();

                        intptrBuff = intptrBuff.Increment<Structures.V9TemplateHeader>();
                        readByteCount += Marshal.SizeOf(typeof(Structures.V9TemplateHeader));

                        if (tHdr.templateId > 255)
                        {
                            if (intptrBuff.ToInt64() + (long)tHdr.fieldCount * Marshal.SizeOf(typeof(Structures.V9TemplateField)) > intptrBuffEnd.ToInt64()) return flows;
                            IpfixTemplate newTemplate = new IpfixTemplate(tHdr.templateId);

                            //add fields definition to template
                            List<TemplateType> defined = new List<TemplateType>();//some NetFlow records have duplicated field definitions!
                            for (int i = 0; i < tHdr.fieldCount; i++)
                            {
                                Structures.V9TemplateField field = intptrBuff.ElementAt<Structures.V9TemplateField>();
                                TemplateType fieldType = (TemplateType)field.Type.reverseByteOrder();

                                defined.Add(fieldType);
                                newTemplate.AddField(fieldType, field.Length.reverseByteOrder());
                                intptrBuff = intptrBuff.Increment<Structures.V9TemplateField>();
                            }

                            readByteCount += (newTemplate.FieldCount * 4); //why multiply by 4 I don't know!

                            //add template to catalogue
                            TemplateKey templKey = new TemplateKey() { FlowsetID = tHdr.templateId, ExporterIP = remAddr.AddressToUInt(), ExporterID = hdr.domainId };
                            lock (Templates)
                            {
                                if (Templates.ContainsKey(templKey))
                                {
                                    Templates.Remove(templKey); //remove existing template with same id and exporter address
                                    Templates.Add(templKey, newTemplate);//and update it
                                }
                                else Templates.Add(templKey, newTemplate);

                            }
                        }
                    } while (readByteCount < fsHdr.setLength);
                }//Template flowset id
                else if (fsHdr.setId == 3)
                {
                    try
                    {
                        intptrBuff = intptrBuff.Increment((int)fsHdr.setLength - Marshal.SizeOf(typeof(Structures.IpfixFlowsetHeader)));
                    }
                    catch (Exception e) { Logger.Exception(Strings.GetResString(49), e); }
                }//Option Template flowset id
                else
                {
                    break;
                }

                if (intptrBuff.ToInt64() >= intptrBuffEnd.ToInt64()) break;
            } //while (true)

            return flows;
        } //ParsePacket

    }//IpfixReader
}
