/*
 * Describes a billable customer service: its tariff and currency by id and name, the fee amount,
 * the period and PeriodEvery count, an active flag and a set of boolean options. History holds
 * past fee entries and Taxes holds integer ids. Neither list is created here, so both are null
 * until assigned.
 */
using QuataRo.Tariscope.DAL;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class CustomerServiceModel
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Code { get; set; }
        public int TarifID { get; set; }
        public string TarifName { get; set; }
        public string CurrencyName { get; set; }
        public decimal FeeAmount { get; set; }
        public CustomerServicesPeriod Period { get; set; }
        public bool IsActive { get; set; }
        public int PeriodEvery { get; set; }
        public bool MultipleDNs { get; set; }
        public bool AlignToPeriod { get; set; }
        public bool AssumeMonthFee { get; set; }
        public bool NoNegativeCharge { get; set; }
        public bool RespectDamages { get; set; }
        public bool RequireDN { get; set; }
        public bool PostPaid { get; set; }
        public bool UseDateModifiers { get; set; }
        public int CurrencyID { get; set; }
        public List<CustomerServiceHistoryItemModel> History { get; set; }
        public List<int> Taxes { get; set; }
    }
}
