namespace Structures
{
    using System;
    using System.Runtime.InteropServices;
    using QuataRo.FlowCollector.Protocols;

    // All structures hold the bytes in network order as they lie in the packet; readers reverse
    // the byte order of the fields they use.

    /// <summary>
    /// The first four bytes of every NetFlow/IPFIX packet: version and record count (IPFIX:
    /// message length).
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct NetFlowHeader
    {
        public UInt16 Version;
        public UInt16 Count;
    }

    /// <summary>
    /// The rest of the 20-byte NetFlow v9 packet header after version and count.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct V9Header
    {
        public UInt32 sysUptime;
        public UInt32 unixSecs;
        public UInt32 sequenceNumber;
        public UInt32 sourceId;
    }

    /// <summary>
    /// A v9 flowset header: id 0 templates, 1 option templates, above 255 data of that template.
    /// The length counts the header too.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct V9TemplateSetHeader
    {
        public UInt16 flowsetId;
        public UInt16 length;
    }

    /// <summary>
    /// One field of a v9/IPFIX template: its type and its length in bytes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct V9TemplateField
    {
        public UInt16 Type;
        public UInt16 Length;
    }

    /// <summary>
    /// The rest of the 16-byte IPFIX message header after version and length.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct IpfixMessageHeader
    {
        public UInt32 exportTime;
        public UInt32 sequenceNumber;
        public UInt32 domainId;
    }

    /// <summary>
    /// An IPFIX set header: id 2 templates, 3 option templates, above 255 data. The length counts
    /// the header too.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct IpfixFlowsetHeader
    {
        public UInt16 setId;
        public UInt16 setLength;
    }

    /// <summary>
    /// The id and field count of a template as the template class keeps them.
    /// </summary>
    public struct IpfixTemplateHeader
    {
        public UInt16 templateId;
        public UInt16 fieldCount;
    }

    /// <summary>
    /// A template field as the template class keeps it, in host order.
    /// </summary>
    public struct IpfixTemplateField
    {
        public TemplateType elementId;
        public UInt16 Length;
        public bool IsEnterpriseField;
    }
}
