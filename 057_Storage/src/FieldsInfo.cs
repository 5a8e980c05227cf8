using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

/// <summary>
/// The flow fields a storage can write, read from fieldsinfo.xml beside the program.
/// </summary>
public class FieldsInfo
{
    public const string FileName = "fieldsinfo.xml";

    public List<FieldInfo> Fields { get; set; } = new List<FieldInfo>();

    public static FieldsInfo FromXml()
    {
        using (var stream = File.OpenRead(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName)))
        {
            return (FieldsInfo)new XmlSerializer(typeof(FieldsInfo)).Deserialize(stream);
        }
    }
}

/// <summary>
/// One field: its type number, the code that names it in commands and columns, how its value is
/// written (byte, uint16, uint32, uint64, string, binary, ipv6, mac, datetime, unixtime) and a
/// description.
/// </summary>
public class FieldInfo
{
    public int FlowFieldType { get; set; }

    public string Code { get; set; }

    public string DataType { get; set; }

    public string Description { get; set; }
}
