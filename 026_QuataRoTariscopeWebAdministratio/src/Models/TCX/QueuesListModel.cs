using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// List of queues
    /// </summary>
    public class QueuesListModel
    {
        /// <summary>
        /// List of Queues
        /// </summary>
        public List<QueueModel> list { get; set; }

        public bool licenseRestricted { get; set; }

        /// <summary>
        /// list starts empty so callers can iterate it directly.
        /// </summary>
        public QueuesListModel()
        {
            list=new List<QueueModel>();
        }
    }
}
