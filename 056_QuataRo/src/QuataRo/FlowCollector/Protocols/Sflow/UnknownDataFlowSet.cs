namespace QuataRo.FlowCollector.Protocols.Sflow
{
    /// <summary>
    /// Represents a flow set that contains captured flow information for given flow set ID
    /// If we have an appropriate template but have not yet decoded the datasets contained
    /// </summary>
    class UnknownDataFlowSet
    {
        /// <summary>
        /// The flow device that this data flow set relates to
        /// </summary>
        FlowExporterDevice DevID;
        /// <summary>
        /// The UNIX time from the flow header
        /// </summary>
        uint UNIXTime;

        /// <summary>
        /// Template ID
        /// </summary>
        public string TemplateID;
        /// <summary>
        /// Buff
        /// </summary>
        public byte[] buff;

        /// <summary>
        /// Create a new data flow set object
        /// </summary>
        /// <param name="templateID"></param>
        /// <param name="Buff"></param>
        /// <param name="devID"></param>
        /// <param name="unixTime"></param>
        public UnknownDataFlowSet(string templateID, byte[] Buff, FlowExporterDevice devID, uint unixTime)
        {
            
            // The device and timestamp are kept so the buffer can later be decoded in the context
            // of the exporter and packet it arrived in.
            this.DevID = devID;
            this.UNIXTime = unixTime;

            // The template ID is stored as a string key, so it must match the form used when the
            // template was registered for lookup to succeed.
            this.TemplateID = templateID;

            // The buffer is held by reference, not copied, so the caller must not reuse or
            // overwrite it before decoding.
            this.buff = Buff;
        }

    }
}
