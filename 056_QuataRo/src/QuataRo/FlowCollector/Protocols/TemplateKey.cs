namespace QuataRo.FlowCollector.Protocols
{
    /// <summary>
    /// Identifies a v9/IPFIX template: its id within the exporter's address and source id.
    /// </summary>
    public struct TemplateKey
    {
        public ushort FlowsetID;
        public uint ExporterIP;
        public uint ExporterID;

        public override int GetHashCode()
        {
            return FlowsetID ^ (int)ExporterIP ^ (int)ExporterID;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is TemplateKey)) return false;
            TemplateKey o = (TemplateKey)obj;
            return FlowsetID == o.FlowsetID && ExporterIP == o.ExporterIP && ExporterID == o.ExporterID;
        }
    }
}
