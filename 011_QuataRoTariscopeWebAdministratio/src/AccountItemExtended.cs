/*
 * Extends the data-layer AccountItem with two display names for the abonent.
 */
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AccountItemExtended : AccountItem
    {
        public string TariscopeAbonentName { get; set; }
        public string AbonentFullName { get; set; }
    }
}
