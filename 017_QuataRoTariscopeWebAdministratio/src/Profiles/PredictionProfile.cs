/*
 * A settings bag for the prediction run, filled through public setters on top of the defaults the
 * constructor sets.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles
{
    public class PredictionProfile
    {
        public string TariscopeConnectionString { get; set; }

        public string DatabaseConnectionString { get; set; }

        public DateTime ActionDay { get; set; }

        public Single PaymentTreshold { get; set; }

        public Int32 PrevPeriodMonths { get; set; }

        public Int32 LogLevel { get; set; }

        public string EmailAdresses { get; set; }

        public string EmailBody { get; set; }

        public string EmailSubject { get; set; }

        public bool SendEmail { get; set; }

        public bool SendEmailOnlyIfExists { get; set; }

        public Enums.GroupingType Grouping { get; set; }

        public Enums.TargetMonth Month { get; set; }

        public float InaccuracyTreshold { get; set; }

        public int MaxAutoGroups { get; set; }

        public PredictionProfile()
        {
            // The action day defaults to thirty minutes after construction, in local time.
            ActionDay = DateTime.Now.AddHours(0.5);
            PrevPeriodMonths = 12;
            PaymentTreshold = 5;
            LogLevel = 4;
            // The connection strings, email addresses and email subject stay null unless a caller
            // sets them.
            EmailBody = "{body}";
            InaccuracyTreshold = 20;
            MaxAutoGroups = 10;
            // Grouping starts at Nothing and the target month starts at Current.
            Grouping = Enums.GroupingType.Nothing;
            Month = Enums.TargetMonth.Current;
        }
    }
}
