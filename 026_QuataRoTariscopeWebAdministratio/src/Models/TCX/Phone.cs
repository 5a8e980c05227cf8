namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// Phone to be added during extension creation
    /// </summary>
    public class Phone
    {
        /// <summary>
        /// Phone number
        /// </summary>
        public string ExtensionNumber { get; set; }

        /// <summary>
        /// Phone description
        /// </summary>
        public string Name { get; set; }
    }
}
