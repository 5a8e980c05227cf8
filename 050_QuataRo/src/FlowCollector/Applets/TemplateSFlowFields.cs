namespace FlowCollector.Applets
{
    /// <summary>
    /// The flow fields an sFlow flow sample carries (decoded from the sampled packet header and the
    /// sample itself), under their TemplateType numbers, as TemplateV5Fields does for NetFlow v5.
    /// </summary>
    public enum TemplateSFlowFields : ushort
    {
        IN_BYTES = TemplateType.IN_BYTES,
        IN_PKTS = TemplateType.IN_PKTS,
        PROTOCOL = TemplateType.PROTOCOL,
        SRC_TOS = TemplateType.SRC_TOS,
        TCP_FLAGS = TemplateType.TCP_FLAGS,
        L4_SRC_PORT = TemplateType.L4_SRC_PORT,
        IPV4_SRC_ADDR = TemplateType.IPV4_SRC_ADDR,
        INPUT_SNMP = TemplateType.INPUT_SNMP,
        L4_DST_PORT = TemplateType.L4_DST_PORT,
        IPV4_DST_ADDR = TemplateType.IPV4_DST_ADDR,
        OUTPUT_SNMP = TemplateType.OUTPUT_SNMP,
        IPV6_SRC_ADDR = TemplateType.IPV6_SRC_ADDR,
        IPV6_DST_ADDR = TemplateType.IPV6_DST_ADDR,
        SAMPLING_INTERVAL = TemplateType.SAMPLING_INTERVAL,
        IN_SRC_MAC = TemplateType.IN_SRC_MAC,
        OUT_DST_MAC = TemplateType.OUT_DST_MAC,
        SRC_VLAN = TemplateType.SRC_VLAN,
        DST_VLAN = TemplateType.DST_VLAN
    }
}
