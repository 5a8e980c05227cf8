/*
 * Carries step 0 device-wizard form values: company and country, backup path and period, main
 * currency and VATPrecent, plus switches for account IDs, jobs, backups and monthly database
 * upkeep.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.DeviceWizard
{
    public class Step0Model
    {
        public string CompanyName { get; set; }
        public string CountryCode { get; set; }
        public string? BackupPath { get; set; }
        public string? CurrencyProfile { get; set; }
        public double VATPrecent { get; set; }
        public int BackupPeriod { get; set; }
        public int MainCurrency { get; set; }
        public bool AutoGenerateAccountID { get; set; }
        public bool EnableTariscopeJobs { get; set; }
        public bool CreateDBBackups { get; set; }
        public bool EveryMonthClearDB { get; set; }
        public bool EveryMonthOptyDB { get; set; }
        public bool UpdateCurrencyProfile { get; set; }
    }
}
