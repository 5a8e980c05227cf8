using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.SureTax.Models
{
    /// <summary>
    /// A subscriber marked non-profit: TaxeFree lists the lowercased taxes it does not pay, AHIDs
    /// the history rows of the current rating run that belong to it.
    /// </summary>
    public class NonProfitAbonent
    {
        public int ID { get; set; }
        public List<string> TaxeFree { get; set; } = new List<string>();
        public List<int> AHIDs { get; set; } = new List<int>();
    }
}
