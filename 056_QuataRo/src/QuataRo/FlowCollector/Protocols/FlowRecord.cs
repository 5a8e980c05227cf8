namespace QuataRo.FlowCollector.Protocols
{
    using QuataRo.Shared.Binary;
    using System;
    using System.Collections.Generic;
    using System.Text;

    public struct FlowRecord
    {
        /// <summary>
        /// The version of the flow package.
        /// </summary>
        public FlowVersionEnum Version;
        /// <summary>
        /// Holds the source IP and the ID of the flow exporter device.
        /// </summary>
        public FlowExporterDevice FlowExporter;
        /// <summary>
        /// Holds the Flow record fields along with their type according to the flow version.
        /// </summary>
        public Dictionary<TemplateType, byte[]> Fields;
        private DateTime _recordDate;
        /// <summary>
        /// Initializes a new flow record using the version as parameter.
        /// Initializes the Date to the current time, fully qualifies the flow exporter object, and initializes
        /// the Fields dictionary.
        /// </summary>
        /// <param name="version">Unique number for the flow version.</param>
        public FlowRecord(FlowVersionEnum version)
        {
            Version = version;
            _recordDate = DateTime.Now;
            FlowExporter = new FlowExporterDevice(0, null);
            Fields = new Dictionary<TemplateType, byte[]>();
        }

        /// <summary>
        /// DateTime Max is year 9999, while the max for unixtime is 2038, but this will not be a problem for 20+ years.
        /// </summary>
        static DateTime centuryBegin = new DateTime(1970, 1, 1, 0, 0, 0); // 1st January 1970

        /// <summary>
        /// Gets a new line seperated string describing the flow fields.
        /// </summary>
        /// <returns>New line seperated string describing the flow fields.</returns>
        public string GetFieldDetails()
        {
            StringBuilder recordStr = new StringBuilder();

            foreach (var field in Fields)
            {
                recordStr.AppendLine(string.Format("{0}:{1}", field.Key, NetworkConverter.GetHexString(field.Value)));
            }

            return recordStr.ToString();
        }

        /// <param name="CorrectZone">Set true if the FlowCollector Service 
        /// runs on a different timezone than the Netflow Exporting Device</param>
        public void SetItemDate(uint value, bool CorrectZone)
        {
            _recordDate = centuryBegin.AddSeconds(value);
            if (CorrectZone) _recordDate = _recordDate.ToLocalTime();
        }//SetItemDate

        #region field getters

        /// <summary>
        /// Gets date pertaining to flow seen. 
        /// </summary>
        public DateTime RecordDate
        {
            get { return _recordDate; }
        }
        public uint ipv4SrcAddr
        {
            get { return GetFieldUInt32(TemplateType.IPV4_SRC_ADDR); }
        }
        public uint ipv4DstAddr
        {
            get { return GetFieldUInt32(TemplateType.IPV4_DST_ADDR); }
        }

        public byte ipv4SrcMask
        {
            get { return GetFieldByte(TemplateType.SRC_MASK); }
        }
        public byte ipv4DstMask
        {
            get { return GetFieldByte(TemplateType.DST_MASK); }
        }

        public uint NextHopIP
        {
            get { return GetFieldUInt32(TemplateType.IPV4_NEXT_HOP); }
        }

        public ulong outBytes
        {
            get { return GetFieldUInt64(TemplateType.OUT_BYTES); }
        }
        public ulong inBytes
        {
            get { return GetFieldUInt64(TemplateType.IN_BYTES); }
        }

        public ushort SrcPort
        {
            get { return GetFieldUInt16(TemplateType.L4_SRC_PORT); }
        }
        public ushort DstPort
        {
            get { return GetFieldUInt16(TemplateType.L4_DST_PORT); }
        }

        public byte ProtocolID
        {
            get { return GetFieldByte(TemplateType.PROTOCOL); }
        }
        public byte TypeOfService
        {
            get { return GetFieldByte(TemplateType.SRC_TOS); }
        }

        public uint OutPKTS
        {
            get { return GetFieldUInt32(TemplateType.OUT_PKTS); }
        }
        public uint InPKTS
        {
            get { return GetFieldUInt32(TemplateType.IN_PKTS); }
        }
		public ushort OutputInterfaceID
        {
            get { return GetFieldUInt16(TemplateType.OUTPUT_SNMP); }
        }
        public ushort InputInterfaceID
        {
            get { return GetFieldUInt16(TemplateType.INPUT_SNMP); }
        }

        public ushort GetInterfaceID()
        {
            if (InputInterfaceID == 0) return OutputInterfaceID;
            return InputInterfaceID;
        }
        public byte Direction
        {
            get { return GetFieldByte(TemplateType.DIRECTION); }
        }
        public byte FlowSamplerID
        {
            get { return GetFieldByte(TemplateType.FLOW_SAMPLER_ID); }
        }

        public uint FirstSwitched
        {
            get { return GetFieldUInt32(TemplateType.FIRST_SWITCHED); }
        }

        public uint LastSwitched
        {
            get { return GetFieldUInt32(TemplateType.LAST_SWITCHED); }
        }
        public uint GetDeltaSeconds()
        {
            uint deltaSeconds;

            try
            {
                deltaSeconds = (LastSwitched - FirstSwitched) / 1000;
                if (deltaSeconds < 1)
                {
                    deltaSeconds = 1;
                }

                if (deltaSeconds > 10000)
                {
                    deltaSeconds = 1;
                }

                return deltaSeconds;
            }
            catch
            {
                return 1;
            }//try
        }//GetDeltaSeconds
        public string ExporterAddress
        {
            get { return FlowExporter.Address.ToString(); }
        }
        public string srcIP
        {
            get { return AddressHelpers.IPv4ToString(ipv4SrcAddr); }
        }
        public string dstIP
        {
            get { return AddressHelpers.IPv4ToString(ipv4DstAddr); }
        }
        #endregion

        #region GetField

        /// <summary>
        /// Gets a byte array of the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A byte array of the field value if exists, null if not.</returns>
        public byte[] TryGetField(TemplateType FieldType)
        {
            byte[] value = null;
            if (Fields.TryGetValue(FieldType, out value)) return value;
            return null;
        }

        /// <summary>
        /// Gets a byte representing the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>One byte representing the field value.</returns>
        public byte GetFieldByte(TemplateType FieldType)
        {
            byte[] value = TryGetField(FieldType);

            if (value == null)
            {
                return 0;
            }
            else
            {
                return value[0];
            }

        }

        /// <summary>
        /// Gets an array of bytes representing the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>The bytes of the field value if exists, null if not.</returns>
        public byte[] GetFieldBytes(TemplateType FieldType)
        {
            return TryGetField(FieldType);
        }

        /// <summary>
        /// Gets a string representing the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A string representing the field value.</returns>
        public string GetFieldString(TemplateType FieldType)
        {
            byte[] data;
            data = TryGetField(FieldType);
            if (data == null)
            {
                return string.Empty;
            }
            return EndianBitConverter.ToString(data, 0);
        }
        /// <summary>
        /// Gets a hexadecimal string of the field values.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A string of hexadecimal values representing the whole field value.</returns>
        public string GetFieldHexString(TemplateType FieldType)
        {
            byte[] data;
            data = TryGetField(FieldType);
            return data == null ? string.Empty : NetworkConverter.GetHexString(data);
        }
        /// <summary>
        /// Gets a UINT16 value representing the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A UINT16 representing the field value.</returns>
        public UInt16 GetFieldUInt16(TemplateType FieldType)
        {
            byte[] data;
            data = TryGetField(FieldType);

            if (data == null)
            {
                return 0;
            }
            else if (data.Length >= 2)
            {
                return EndianBitConverter.Big.ToUInt16(data, 0);
            }
            else
            {
                return 0;
            }
        }
        /// <summary>
        /// Gets a UINT32 value representing the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A UINT32 representing the field value.</returns>
        public UInt32 GetFieldUInt32(TemplateType FieldType)
        {
            byte[] data;
            data = TryGetField(FieldType);

            if (data == null)
            {
                return 0;
            }
            else if (data.Length >= 4)
            {
                return EndianBitConverter.Big.ToUInt32(data, 0);
            }
            else if (data.Length == 2) //some old Cisco equipment?
            {
                return EndianBitConverter.Big.ToUInt16(data, 0);
            }
            else
            {
                return 0;
            }
        }
        /// <summary>
        /// Gets a UINT64 value representing the field value.
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A UINT64 representing the field value.</returns>
        public UInt64 GetFieldUInt64(TemplateType FieldType)
        {
            byte[] data;
            data = TryGetField(FieldType);

            if (data == null)
            {
                return 0;
            }
            else if (data.Length >= 8)
            {
                return EndianBitConverter.Big.ToUInt64(data, 0);
            }
            else if (data.Length == 4)
            {
                return EndianBitConverter.Big.ToUInt32(data, 0);
            }
            else if (data.Length == 2)
            {
                return EndianBitConverter.Big.ToUInt16(data, 0);
            }
            else
            {
                return 0;
            }
        }
        /// <summary>
        /// converts a Unix timestamp (seconds since 1970) into .NET DateTime. 
        /// </summary>
        /// <param name="FieldType">The type of the field.</param>
        /// <returns>A C# DateTime object.</returns>
        public DateTime GetFieldUnixTime(TemplateType FieldType)
        {
            return centuryBegin.AddSeconds(GetFieldUInt32(FieldType));
        }

        #endregion

        #region Conversions
        public override string ToString()
        {
            return string.Empty;
        }

        #endregion

        #region Clone

        /// <summary>
        /// Creates a clone of the flow record. This is used prior to packet editing during replay.
        /// </summary>
        /// <returns>Returns a clone of the FlowRecord object with its own copy of the fields.</returns>
        public FlowRecord Clone()
        {
            FlowRecord copy = (FlowRecord)MemberwiseClone();
            if (Fields != null)
            {
                copy.Fields = new Dictionary<TemplateType, byte[]>(Fields.Count);
                foreach (var field in Fields)
                {
                    copy.Fields[field.Key] = field.Value == null ? null : (byte[])field.Value.Clone();
                }
            }
            return copy;
        }
        #endregion
    }//FlowRecord

    namespace FlowRecordExtensions
    {
        public static class FilterValidator
        {
            static public bool TestPacket(this FlowFilter filter, FlowRecord rec)
            {
                if (filter.IsEmpty()) return true;

                try
                {
                    if (!filter.ProtocolFilter.IsValid(rec.ProtocolID)) return false;
                }
                catch { }
                try
                {
                    if (!filter.HostFilter.IsValid(rec.ipv4SrcAddr, rec.ipv4DstAddr)) return false;
                }
                catch { }
                try
                {
                    if (!filter.PortFilter.IsValid(rec.SrcPort, rec.DstPort)) return false;
                }
                catch { }

                return true;
            }//TestPacket
        }
    }
}
