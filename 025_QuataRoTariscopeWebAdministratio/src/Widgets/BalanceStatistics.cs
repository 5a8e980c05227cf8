/*
 * Shows month-to-date balance figures: the balance on the first day of the current month, the
 * balance now, the payments made since then, and a derived charged amount. Update fixes both dates
 * from the local clock. It then makes three DAL calls on one connection before deriving the rest.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Linq;
using static System.Linq.Enumerable;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class BalanceStatistics : WidgetBase
    {
        public decimal BalanceOnFirstDay { get; set; }
        public decimal BalanceOnCurrentDay { get; set; }
        public decimal ChargedOnCurrentDay { get; set; }
        public decimal PaymentOnCurrentDay { get; set; }
        public DateTime FirstDay { get; set; }
        public DateTime CurrentDay { get; set; }
        public string BalanceOnCurrentDayColor { get; set; }

        public BalanceStatistics() : this(-1) { }

        public BalanceStatistics(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.BalanceStatisticsName;
            Title = Name;
            Description = Resource.BalanceStatisticsDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{F794232B-1172-48A3-BBE4-D56224655216}";
        }

        public override void Update()
        {
            
            CurrentDay = DateTime.Now;
            // FirstDay is midnight on day 1 of the current month, while CurrentDay keeps the full
            // current time.
            FirstDay = new DateTime(CurrentDay.Year, CurrentDay.Month, 1);

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var dal = DAL.Widgets.Instance(connection);

                BalanceOnFirstDay = dal.GetBalanceToDate(FirstDay);
                BalanceOnCurrentDay = dal.GetBalanceToDate(CurrentDay);
                PaymentOnCurrentDay = dal.GetPaymentsInPeriod(FirstDay, CurrentDay);

                // Charges are estimated from magnitudes. With a first-day balance of -100, a
                // current balance of -150 and payments of 30, the charged amount is 150 - 100 + 30
                // = 80.
                ChargedOnCurrentDay = Math.Abs(BalanceOnCurrentDay) - Math.Abs(BalanceOnFirstDay) + Math.Abs(PaymentOnCurrentDay);

                // The color follows the sign of the current balance, with separate colors for
                // zero, positive and negative.
                if (BalanceOnCurrentDay == 0)
                    BalanceOnCurrentDayColor = "#000000";
                else if (BalanceOnCurrentDay > 0)
                    BalanceOnCurrentDayColor = "#00B294";
                else
                    BalanceOnCurrentDayColor = "#E74856";
            }
        }
    }
}
