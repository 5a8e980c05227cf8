using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// Status of calls fro the GSTAT_CALLS request
    /// </summary>
    public class ActiveCallModel
    {
        /// <summary>
        /// Internal ID
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Called phone
        /// </summary>
        public string Callee { get; set; }

        /// <summary>
        /// Caller phone
        /// </summary>
        public string Caller { get; set; }

        /// <summary>
        /// Cal status
        /// </summary>
        public string Status { get; set; }
        
        /// <summary>
        /// Date that the call was estabdlished
        /// </summary>
        public DateTime EstablishedAt { get; set; }

        /// <summary>
        /// Last date that the call changer it status
        /// </summary>
        public DateTime LastChangeStatus { get; set; }
    }
}
