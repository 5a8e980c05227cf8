using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// List of active calls from the GSTAT_CALLS request
    /// </summary>
    public class ActvieCallsListModel
    {
        /// <summary>
        /// List of active calls
        /// </summary>
        public List<ActiveCallModel> list { get; set; }

        /// <summary>
        /// The list starts empty so callers can iterate without a null check when no calls are
        /// returned.
        /// </summary>
        public ActvieCallsListModel()
        {

            list = new List<ActiveCallModel>();

        }
    }
}
