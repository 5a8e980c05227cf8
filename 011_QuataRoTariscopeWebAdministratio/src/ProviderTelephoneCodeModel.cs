using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Provider code model
    /// </summary>
    public class ProviderTelephoneCodeModel
    {
        /// <summary>
        /// Get or set current ID
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Get or set current name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Get or set custom text in brackets of code
        /// </summary>
        public string BracketsText { get; set; }

        /// <summary>
        /// Get or set code used to connect abonent's queue
        /// </summary>
        public string Code { get; set; }

        /// <summary>
        /// Get or set startup datetime from which the code is applied
        /// </summary>
        public DateTime From { get; set; }

        /// <summary>
        /// Get or set end datetime till which the code is applied
        /// </summary>
        public DateTime To { get; set; }

        /// <summary>
        /// Specifies if the code is local i.e. used within the company
        /// </summary>
        public bool IsLocal { get; set; }
    }
}
