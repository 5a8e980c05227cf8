namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    /// <summary>
    /// One extension of the ExtensionList request
    /// </summary>
    public class ExtensionModel
    {
        /// <summary>
        /// Object Id of the extension, its extension number
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Extension number
        /// </summary>
        public string Number { get; set; }

        public string FirstName { get; set; }

        public string LastName { get; set; }

        public string Email { get; set; }
    }
}
