/*
 * Shows an exchange rate between the main currency stored in Settings and a target currency chosen
 * in the widget configuration. Update reads each currency's code and name with its own query and
 * connection, and parses the code as an integer. It then loads rates through an NBU object built
 * from the main currency and formats Message from them. If the target is missing or the load
 * fails, Message carries an error text instead, and DisplayType stays 0.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministrator.Exchange;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class CurrencyRate : WidgetBase
    {
        /// <summary>
        /// Joins the value of the 'MainCurrency' setting to CurrencyNames.ID to get the main
        /// currency's Code and Name.
        /// </summary>
        const string MAIN_CURRENCY = @"select top 1 CurrencyNames.Code, CurrencyNames.Name from Settings join CurrencyNames on CurrencyNames.ID = Settings.Value where [Key] = 'MainCurrency'";
        /// <summary>
        /// The {0} placeholder is filled with TargetId by string.Format before the query runs.
        /// </summary>
        const string TARGET_CURRENCY = @"select top 1 Code, Name from CurrencyNames where ID = {0}";

        public bool IsSuccess { get; set; }
        public string Message { get; set; }
        public int DisplayType { get; set; }

        public CurrencyRate() : this(-1) { }

        public CurrencyRate(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.CurrencyRateName;
            Title = Name;
            Description = Resource.CurrencyRateDesc;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new Configurations.CurrencyRateConfigurations();
        }

        public override string GetUID()
        {
            return "{36DB7DC9-FEC7-46CA-99D2-7249947129DA}";
        }

        public override void Update()
        {
            var configuration = Configuration as Configurations.CurrencyRateConfigurations;

            // Reset first, so every early exit and every failed load reports type 0.
            DisplayType = 0;

            if (configuration.TargetId <= 0)
            {
                Message = Resource.CurrencyNotSpecified;
                return;
            }

            var intC1 = 0;
            var C1 = "";
            var intC2 = 0;
            var C2 = "";

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var query = MSSQL.NewQuery(connection, MAIN_CURRENCY))
                {
                    using (var reader = query.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // Code is read as a string and then parsed; a non-numeric code or a
                            // missing row leaves the number at 0 and the name empty.
                            int.TryParse(reader.GetString(0), out intC1);
                            C1 = reader.GetString(1);
                        }
                    }
                }
            }

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                using (var query = MSSQL.NewQuery(connection, string.Format(TARGET_CURRENCY, configuration.TargetId)))
                {
                    using (var reader = query.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            int.TryParse(reader.GetString(0), out intC2);
                            C2 = reader.GetString(1);
                        }
                    }
                }
            }

            var exchange = new NBU(C1, intC1);
            IsSuccess = exchange.Load();

            if (IsSuccess)
            {
                // When the main currency's name is "UAH", the non-inverted rate is 1 / GetRateTo;
                // otherwise it is GetRateTo itself. The inverted form uses GetRateFrom in both
                // branches. With Digits set to 2 and a GetRateTo result of 0.025, the "UAH" branch
                // prints 40.00.
                if (C1 == "UAH")
                {

                    // DisplayType 0 writes "1 A = r B"; any other value writes only "r B".
                    if (configuration.DisplayType == 0)
                        Message = configuration.IsInvert ? $"1 {C2} = {exchange.GetRateFrom(intC2).ToString($"F{configuration.Digits}")} {C1}" : $"1 {C1} = {(1 / exchange.GetRateTo(intC2)).ToString($"F{configuration.Digits}")} {C2}";
                    else
                        Message = configuration.IsInvert ? $"{exchange.GetRateFrom(intC2).ToString($"F{configuration.Digits}")} {C1}" : $"{(1 / exchange.GetRateTo(intC2)).ToString($"F{configuration.Digits}")} {C2}";
                }
                else
                {
                    if (configuration.DisplayType == 0)
                        Message = configuration.IsInvert ? $"1 {C2} = {exchange.GetRateFrom(intC2).ToString($"F{configuration.Digits}")} {C1}" : $"1 {C1} = {exchange.GetRateTo(intC2).ToString($"F{configuration.Digits}")} {C2}";
                    else
                        Message = configuration.IsInvert ? $"{exchange.GetRateFrom(intC2).ToString($"F{configuration.Digits}")} {C1}" : $"{exchange.GetRateTo(intC2).ToString($"F{configuration.Digits}")} {C2}";
                }

                // DisplayType is copied only after a successful load, so a failure keeps the reset
                // value of 0.
                DisplayType = configuration.DisplayType;
            }
            else
                Message = exchange.Message;
        }
    }
}
