using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Tax model
    /// </summary>
    public class TaxModel
    {
        /// <summary>
        /// Get or set current ID
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Get or set tax code
        /// </summary>
        [DataType(DataType.Text)]
        public string Code { get; set; }

        /// <summary>
        /// Get or set short name
        /// </summary>
        [Required]
        [DataType(DataType.Text)]
        public string ShortName { get; set; }

        /// <summary>
        /// Get or set full name
        /// </summary>
        [DataType(DataType.Text)]
        public string FullName { get; set; }

        /// <summary>
        /// Get or set tax percentage
        /// </summary>
        [Required]
        [DataType(DataType.Currency)]
        public double Percentage { get; set; }

        /// <summary>
        /// Default constructor
        /// </summary>
        public TaxModel()
        {
            // Code is not set here and stays null, while ShortName and FullName start empty.
            ID = 0;
            ShortName = string.Empty;
            FullName = string.Empty;
            Percentage = 0.0;
        }

        /// <summary>
        /// Structure constructor
        /// </summary>
        /// <param name="ID"></param>
        /// <param name="Code"></param>
        /// <param name="ShortName"></param>
        /// <param name="FullName"></param>
        /// <param name="Percentage"></param>
        public TaxModel(int ID, string Code, string ShortName, string FullName, double Percentage)
        {
            // The values are stored as given, with no checks on the range of the percentage.
            this.ID = ID;
            this.Code = Code;
            this.ShortName = ShortName;
            this.FullName = FullName;
            this.Percentage = Percentage;
        }
    }
}
