namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// result for fetching prefix data
    /// </summary>
    internal class PrefixesResult
    {
        /// <summary>
        /// The numbers left once prefixes have been applied, with the providers found for each
        /// direction.
        /// </summary>
        internal string FinalCLID;
        internal string FinalDialnumber;
        internal int? IncomingProviderID;
        internal int? OutgoingProviderID;
    }
}
