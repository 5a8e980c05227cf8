using System;
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Model for tariscope category
    /// </summary>
    public class TariscopeCategoryModel
    {
        /// <summary>
        /// Get or set Id 
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Get or set name 
        /// </summary>
        [Required]
        [DataType(DataType.Text)]
        public string Name { get; set; }

        /// <summary>
        /// Get or set description 
        /// </summary>
        [DataType(DataType.Text)]
        public string Description { get; set; }

        /// <summary>
        /// Get or set type 
        /// </summary>
        public int Type { get; set; }

        /// <summary>
        /// Tostring override 
        /// </summary>
        /// <returns>Returns string</returns>
        public override string ToString()
        {
            // Example output: ID 5 and Name "Local" give "5:Local".
            return $"{ID}:{Name}";
        }
    }
}
