namespace QuataRo.FlowCollector.Protocols
{
    /// <summary>
    /// The version number in the first two bytes of a flow packet.
    /// </summary>
    public enum FlowVersionEnum : ushort
    {
        NetFlowV5 = 5,
        NetflowV9 = 9,
        IPFIX = 10
    }
}
