namespace IPCollector
{
    /// <summary>
    /// A flow exporter the collector accepts packets from, when active.
    /// </summary>
    public class FlowSource
    {
        public string Address { get; set; }

        public string Description { get; set; }

        public bool IsActive { get; set; }
    }
}
