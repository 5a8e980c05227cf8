using System;
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Provider model models
    /// </summary>
    public class ProviderModel : IEquatable<ProviderModel>
    {
        /// <summary>
        /// Get or set current ID
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Get or set current ID
        /// </summary>
        public int IID { get; set; }

        /// <summary>
        /// Get or set current ID
        /// </summary>
        public int OID { get; set; }

        /// <summary>
        /// Get or set current provider name
        /// </summary>
        [DataType(DataType.Text)]
        [Required]
        [MaxLength(100)]
        public string Name { get; set; }

        /// <summary>
        /// Get or set current description
        /// </summary>
        [DataType(DataType.Text)]
        [MaxLength(200)]
        public string Description { get; set; }

        /// <summary>
        /// Compares two models for equality
        /// </summary>
        /// <param name="other">
        /// Epected object
        /// </param>
        /// <returns>
        /// TRUE - if equal <br/>
        /// FALSE - otherwise
        /// </returns>
        public bool Equals(ProviderModel other)
        {
            // Equality uses ID alone, so two providers with the same ID are equal even if Name or
            // Description differ; a null argument gives false.
            return other != null && this.ID == other.ID;
        }

        /// <summary>
        /// Takes the ID hash code
        /// </summary>
        /// <returns>
        /// ID hash code
        /// </returns>
        public override int GetHashCode() => ID.GetHashCode();
    }
}
