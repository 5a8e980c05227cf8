namespace QuataRo.Tariscope.WebAdministration.Server.Services
{
    /// <summary>
    /// An event waiting to be sent to the subscriber registered under InstanceName.
    /// </summary>
    public class SubscriptionEvent
    {
        public string InstanceName { get; set; }

        public Streamer.Event Event { get; set; }
    }
}
