using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// Object Id returned by the service, sent in various other requests
    /// </summary>
    public class TCXIDModel
    {
        /// <summary>
        /// Object Id id
        /// </summary>
        public string Id { get; set; }
    }
}
