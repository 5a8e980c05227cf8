namespace QuataRo.Tariscope.Parser
{
    public class TCXV14ValidateConstants
    {
        public const string Extensions = "Ext.";
        public const string ChainWithColon = "Chain: ";
        /// <summary>
        /// Matched with Contains, so it also matches the Chain: label.
        /// </summary>
        public const string Chain = "Chain";
        public const string Failed = "Failed";
        public const string NoRouteExists = "NoRouteExists";
        public const string TargetNotFound = "TargetNotFound";
        public const string LicenseLimit = "LicenseLimit";
        public const string NotRegistered = "NotRegistered";
        public const string TerminatedByRule = "TerminatedByRule";
        public const string RouteBusy = "RouteBusy";
    }
}
