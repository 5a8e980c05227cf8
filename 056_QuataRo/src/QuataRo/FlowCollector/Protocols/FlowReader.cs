namespace QuataRo.FlowCollector.Protocols
{
    using IntPtrExtensions;
    using QuataRo.FlowCollector.Shared.Sys;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;

    /// <summary>
    /// Reads flows from intptrBuffer using supplied pdu size.
    /// </summary>
    /// <remarks>
    /// Flows are parsed according to protocol version, and are returned as a list of FlowRecord.
    /// </remarks>
    /// <see cref="FlowRecord"/>
    public class FlowReader
    {
        /// <summary>
        /// Holds the filter for the reader.
        /// </summary>
        /// <see cref="FlowFilter"/>
        public FlowFilter Filter;
        /// <summary>
        /// True if flow records date should be converted to local time.
        /// </summary>
        public bool RespectTimeZone = true;
        /// <summary>
        /// Folder of the collector's template files; the service makes sure it exists at start.
        /// </summary>
        public static readonly string TemplatesConfigurationPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "QuataRo", "NetFlowCollector", "Templates");

        /// <summary>
        /// Holds V9 records templates.
        /// </summary>
        private Dictionary<TemplateKey, IpfixTemplate> v9Templates = new Dictionary<TemplateKey, IpfixTemplate>();
        /// <summary>
        /// Holds IPFIX records templates.
        /// </summary>
        private Dictionary<TemplateKey, IpfixTemplate> ipfixTemplates = new Dictionary<TemplateKey, IpfixTemplate>();
 
        /// <summary>
        /// Insert a record field into the record fields dictionary.
        /// </summary>
        /// <param name="intptrBuff">A pointer to the position in buffer that the field starts at.</param>
        /// <param name="rec">FlowRecord that the field will be added to.</param>
        /// <param name="ft">Type of field to be inserted.</param>
        /// <param name="length">Length of the supplied buffer.</param>
        internal static void insertRecordField(IntPtr intptrBuff, FlowRecord rec, TemplateType ft, ushort length)
        {
            try
            {
                rec.Fields.Add(ft, intptrBuff.ReadBytes(length));
            }
            catch { }
        }
		
		 /// <summary>
        /// Gets Packet Exporter Header Object
        /// </summary>
        /// <param name="intptrBuff">A pointer to the position of the packet's exporter header</param>
        /// <returns>Packet Exporter Header varies according to the NetFlow version</returns>
        public static Structures.NetFlowHeader GetHeader(ref IntPtr intptrBuff)
        {
            var hdr = intptrBuff.ElementAt<Structures.NetFlowHeader>();
            hdr.Version = hdr.Version.reverseByteOrder();
            hdr.Count = hdr.Count.reverseByteOrder();

            intptrBuff = intptrBuff.Increment<Structures.NetFlowHeader>();

            return hdr;
        }

        /// <summary>
        /// Parses NetFlow packet
        /// </summary>
        public List<FlowRecord> ParseFlowPacket(IntPtr intptrBuff, int FlowPacketSize, IPAddress remAddr)
        {
            List<FlowRecord> flows;

            try
            {
                Structures.NetFlowHeader hdr;
                IntPtr intptrBuffEnd = intptrBuff.Increment(FlowPacketSize);

                hdr = GetHeader(ref intptrBuff);

                switch ((FlowVersionEnum)hdr.Version)
                {
                    case FlowVersionEnum.NetFlowV5:
                        flows = NetFlowV5Reader.ParsePacket(intptrBuff, hdr, remAddr, RespectTimeZone);
                        break;
                    case FlowVersionEnum.NetflowV9:
                        flows = NetFlowV9Reader.ParsePacket(intptrBuff, intptrBuffEnd, remAddr, v9Templates, RespectTimeZone);
                        break;
                    case FlowVersionEnum.IPFIX:
                        flows = IpfixReader.ParsePacket(intptrBuff, intptrBuffEnd, hdr, remAddr, ipfixTemplates, RespectTimeZone);
                        break;
                    default:
                        throw new NotSupportedException();
                }//switch NetFlowVersion
            }
            catch (Exception e)
            {
                Logger.Exception(Strings.GetResString(47), e);
                flows = new List<FlowRecord>();
            }

            return flows;
        }//ParseFlowPacket
    }//FlowReader

}
