/*
 * Counts answered and unanswered calls for the configured period and turns the two counts into
 * whole-number percentages. Update reads the AnsweringStatisticsConfiguration that the constructor
 * installs and converts its period into a start and an end point. It then asks the DAL for two
 * counts over the same range, which differ only in the flag passed to ToSQL. The percentages are
 * derived afterwards, once the connection is closed.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Extensions;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class AnsweringStatistics : WidgetBase
    {
        public int Answered { get; set; }
        public int Unanswered { get; set; }
        public int AnsweredPercent { get; set; }
        public int UnansweredPercent { get; set; }
        public bool IsPercentage { get; set; }
        public int Mode { get; set; }

        public AnsweringStatistics() : this(-1) { }

        public AnsweringStatistics(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.AnsweringStatisticsName;
            Title = Name;
            Description = Resource.AnsweringStatisticsDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;

            Configuration = new AnsweringStatisticsConfiguration();
        }

        public override string GetUID()
        {
            return "{DEFA4063-0F5B-458E-A76D-398025344230}";
        }

        public override void Update()
        {
            // The cast relies on Configuration still being an AnsweringStatisticsConfiguration;
            // any other type gives null here, and the next line then throws.
            var configuration = Configuration as AnsweringStatisticsConfiguration;

            IsPercentage = configuration.IsPercentage;
            Mode = configuration.Mode;

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var dal = DAL.Widgets.Instance(connection);
                var points = configuration.Period.ToTimePoints();
                Answered = dal.GetCallsCount(configuration.ToSQL(true), points.Item1.ToString(CallStatisticsExtensions.DateTimeISOFormat), points.Item2.ToString(CallStatisticsExtensions.DateTimeISOFormat));
                Unanswered = dal.GetCallsCount(configuration.ToSQL(false), points.Item1.ToString(CallStatisticsExtensions.DateTimeISOFormat), points.Item2.ToString(CallStatisticsExtensions.DateTimeISOFormat));
            }


            if (Answered + Unanswered > 0)
            {
                var total = Answered + Unanswered;

                // Integer division truncates, and Answered takes the rest, so the two always sum
                // to 100. For example, 1 answered and 2 unanswered give 200 / 3 = 66 unanswered
                // and 34 answered.
                UnansweredPercent = Unanswered * 100 / total;
                AnsweredPercent = 100 - UnansweredPercent;
            }
            else
            {
                // With no calls at all, both percentages stay 0 instead of dividing by zero.
                UnansweredPercent = 0;
                AnsweredPercent = 0;
            }
            
        }
    }
}
