/*
 * Describes a currency by id, name, description and code, with its rates and a flag for whether it
 * is the main currency.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class CurrencyRateModel
    {
        public bool IsMain;
        /// <summary>
        /// Gives every member a non-null empty value, so a default instance has no null strings and
        /// no null rates.
        /// </summary>
        public CurrencyRateModel()
        {
            ID = 0;
            Name = string.Empty;
            Description = string.Empty;
            Code = string.Empty;
            Rates = new List<RateModel>();
            IsMain = false;
        }
        /// <summary>
        /// Stores the given rates sequence as it is, so a null or lazy sequence passes straight
        /// through. IsMain is false unless passed.
        /// </summary>
        public CurrencyRateModel(int ID, string Name, string Description, string Code, IEnumerable<RateModel> Rates, bool IsMain = false)
        {
            this.ID = ID;
            this.Name = Name;
            this.Description = Description;
            this.Code = Code;
            this.Rates = Rates;
            this.IsMain = IsMain;
        }
        public int ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Code { get; set; }
        public IEnumerable<RateModel> Rates { get; set; }
    }
}
