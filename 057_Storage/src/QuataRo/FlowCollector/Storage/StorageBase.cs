/*
 * Base for flow record storage backends: derived classes connect, take in records, and buffer and
 * flush them, while this class turns one record field into literal command text. Field definitions
 * load once from XML into a static map keyed by field type. InsertFields starts empty here, and
 * its entries set the data type that picks each field's format.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

using QuataRo.FlowCollector.Protocols;
using QuataRo.Shared.Binary;
using QuataRo.Shared.Logger;

namespace QuataRo.FlowCollector.Storage
{
  public abstract class StorageBase
  {
    protected StorageBase()
    {
    }

    private static readonly FieldsInfo _fieldDefinitions = FieldsInfo.FromXml();

    /// <summary>
    /// ToDictionary throws on a duplicate FlowFieldType, so such a definition would fail the type's
    /// static initialization.
    /// </summary>
    protected static readonly Dictionary<int, FieldInfo> _fieldNames = _fieldDefinitions.Fields.ToDictionary(x => x.FlowFieldType, x => x);

    protected Dictionary<int, FieldInfo> InsertFields = new Dictionary<int, FieldInfo>();

    public abstract ConnectionState State { get; }

    public abstract void Connect();

    public abstract void Close();

    public abstract void AppendRecords(IEnumerable<FlowRecord> Data);

    public abstract void WriteBuffer();

    public abstract void FlushBuffer();

    public StorageProperties Configuration { get; set; }
 
    protected virtual string GetCommandValue(TemplateType fieldId, FlowRecord record)
    {
      switch(fieldId)
      {
        case TemplateType.EXPORTER_IP_V4_ADDRESS:
        {
          var ipBytes = record.FlowExporter.Address.GetAddressBytes();
          if (ipBytes.Length == 4)
          {
            return "0x" + NetworkConverter.GetHexString(ipBytes);
          }
          // Any exporter address that is not 4 bytes, such as IPv6, yields four zero bytes
          // instead.
          return "0x" + NetworkConverter.GetHexString(new byte[4]);
        }

        case TemplateType.EXPORTER_IP_V6_ADDRESS:
        {
          var ipBytes = record.FlowExporter.Address.GetAddressBytes();
          if (ipBytes.Length == 16)
          {
            return "0x" + NetworkConverter.GetHexString(ipBytes);
          }
          // A non-16-byte address gets 12 zero bytes in front; a 4-byte IPv4 address becomes 16
          // bytes that end in its own bytes.
          return "0x" + NetworkConverter.GetHexString(new byte[12]) + NetworkConverter.GetHexString(ipBytes);
        }

        case TemplateType.RecordCollected:
        {
          return "'" + record.RecordDate.ToString("yyyyMMdd HH:mm:ss") + "'";
        }
      }
      // The dictionary indexer throws KeyNotFoundException when fieldId has no entry in
      // InsertFields.
      switch (InsertFields[(int)fieldId].DataType)
      {
        case "byte":
          return record.GetFieldByte(fieldId).ToString(CultureInfo.InvariantCulture);
        case "uint16":
          return record.GetFieldUInt16(fieldId).ToString(CultureInfo.InvariantCulture);
        case "uint32":
          return record.GetFieldUInt32(fieldId).ToString(CultureInfo.InvariantCulture);
        case "uint64":
          return record.GetFieldUInt64(fieldId).ToString(CultureInfo.InvariantCulture);
        case "string":
          // Doubling quotes keeps a value such as O'Neil inside the quotes as 'O''Neil'; a null
          // string becomes ''.
          return "'" + EscapeSqlString(record.GetFieldString(fieldId)) + "'";
        case "binary":
          return "0x" + record.GetFieldHexString(fieldId);
        case "ipv6":
          return "0x" + record.GetFieldHexString(fieldId);
        case "mac":
          return "'" + record.GetFieldHexString(fieldId) + "'";
        case "datetime":
        case "unixtime":
            return "'" + record.GetFieldUnixTime(fieldId).ToString("yyyyMMdd HH:mm:ss") + "'";
      }

      // Any unrecognised data type yields an empty string rather than an error.
      return string.Empty;
    }

    private static string EscapeSqlString(string value)
    {
      return value == null ? null : value.Replace("'", "''");
    }
  }
}
