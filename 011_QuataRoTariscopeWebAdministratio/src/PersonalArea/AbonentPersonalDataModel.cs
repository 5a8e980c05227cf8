/*
 * Collects a subscriber's profile for the personal area: identity and contact data, company and
 * contract details, the avatar as Base64 text, and the current rate plan.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class AbonentPersonalDataModel
    {
        public int ID { get; set; }
        public bool IsFirm { get; set; }
        public string? Name { get; set; }
        public string? Email { get; set; }
        public string? AvatarBase64 { get; set; }
        public string? AccountID { get; set; }
        public string? PersonalCode { get; set; }
        public string? Code { get; set; }
        public string? TaxCode { get; set; }
        public string? Address { get; set; }
        public string? ContractID { get; set; }
        public DateTime? ContractDate { get; set; }
        public DateTime? ConnectionDate { get; set; }
        public List<string> Contacts { get; set; }

        /// <summary>
        /// RatePlanID and RatePlaneConnection are non-nullable, so when unset they read 0 and
        /// DateTime.MinValue.
        /// </summary>
        public bool IsRatePlan { get; set; }
        public int RatePlanID { get; set; }
        public string? PlanDescription { get; set; }
        public string? PlanServices { get; set; }
        public DateTime RatePlaneConnection { get; set; }

        /// <summary>
        /// Contacts starts empty so views can iterate it without a null check.
        /// </summary>
        public AbonentPersonalDataModel()
        {
            Contacts = new List<string>();
        }
    }
}
