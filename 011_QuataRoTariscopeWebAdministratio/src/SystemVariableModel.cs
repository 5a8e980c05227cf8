namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// System variable model
    /// </summary>
    public class SystemVariableModel
    {
        /// <summary>
        /// Get or set key
        /// </summary>
        public string Key { get; set; }

        /// <summary>
        /// Get or set value
        /// </summary>
        public string Value { get; set; }

        /// <summary>
        /// Get or set description
        /// </summary>
        public string Description { get; set; }
    }
}
