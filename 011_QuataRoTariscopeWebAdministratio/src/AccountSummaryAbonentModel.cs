/*
 * Carries one abonent's row in an account summary: department, plan and directory-number details,
 * balance, and contract, on and off dates that may be null.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AccountSummaryAbonentModel
    {
        public int ID { get; set; }
        public int DepartmentID { get; set; }
        public string Name { get; set; }
        public string NumberIP { get; set; }
        public int PlaneID { get; set; }
        public int DNsCount { get; set; }
        public string Description { get; set; }
        public string Contract { get; set; }
        public decimal Balance { get; set; }
        public string Information { get; set; }
        public string AllDNs { get; set; }
        public DateTime? ContractDate { get; set; }
        public DateTime? DateOn { get; set; }
        public DateTime? DateOff { get; set; }
        public string AccountID { get; set; }
        public string DNDesciption { get; set; }
        public string PlaneName { get; set; }
        /// <summary>
        /// Prints only the name, NumberIP and balance, so two rows that differ in other fields
        /// print the same. A null name or NumberIP prints as empty text.
        /// </summary>
        public override string ToString()
        {
            return string.Format("Name: {0}, NumberIP: {1}, Balance: {2}", Name, NumberIP, Balance);
        }
    }
}
