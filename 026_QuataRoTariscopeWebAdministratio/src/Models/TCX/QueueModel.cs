namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// One queue of the QueueList request
    /// </summary>
    public class QueueModel
    {
        /// <summary>
        /// Object Id of the queue, sent to read its members
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Queue number
        /// </summary>
        public string Number { get; set; }
    }
}
