using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    /// <summary>
    /// The subscriber's own data as edited in the personal area: name, codes, bank details,
    /// address, contacts and an optional password change.
    /// </summary>
    public class AbonentEditDataModel
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public bool IsFirm { get; set; }

        public string PersonalCode { get; set; }
        public string Code { get; set; }
        public string TaxCode { get; set; }
        public string BankAccount { get; set; }
        public string BankCode { get; set; }

        public string City { get; set; }
        public string Area { get; set; }
        public string Street { get; set; }
        public string Building { get; set; }
        public string House { get; set; }
        public string Floor { get; set; }
        public string Flat { get; set; }
        public string Zip { get; set; }

        public List<string> Contacts { get; set; } = new List<string>();
        /// <summary>
        /// The contacts joined with commas, as the form posts them.
        /// </summary>
        public string ContactsStr { get; set; }

        public string CurrentPassword { get; set; }
        public string NewPassword { get; set; }
        public string ConfirmPassword { get; set; }
    }
}
