/*
 * Builds line-chart data of call counts for the configured period, taking its settings from a
 * CallStatisticsPlusConfiguration. Update turns the period into time points and queries one count
 * per point for the first series. When CompareID is positive, it queries once more per point for a
 * second series. Each series becomes comma-joined "[index,value]" pairs, and the ticks become
 * "[index, "label"]" pairs. The peak count sets the Y-axis limit, and legend labels and random
 * colors are applied when the configuration asks for them.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Extensions;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;
using static System.Linq.Enumerable;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class CallStatisticsPlus : WidgetBase
    {
        public string FirstLine { get; set; }
        public string SecondLine { get; set; }
        public bool HasSecondLine { get; set; }
        public string Ticks { get; set; }
        /// <summary>
        /// Holds the largest count from either series; GetMaxY then raises it to leave room above
        /// the highest point.
        /// </summary>
        public int RecommendedMaxY { get; set; }
        public string FirstLineLabel { get; set; }
        public string SecondLineLabel { get; set; }

        public CallStatisticsPlus() : this(-1) { }

        public CallStatisticsPlus(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.CallStatisticPlusName;
            Title = Name;
            Description = Resource.CallStatisticsPlusDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new CallStatisticsPlusConfiguration();
        }

        public override string GetUID()
        {
            return "{3369A3D6-7A17-4CDB-869C-6286D8068756}";
        }

        public override void Update()
        {
            var configuration = Configuration as CallStatisticsPlusConfiguration;
            var firstData = new List<string>();
            var ticks = new List<string>();
            var count = 0;

            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var dal = DAL.Widgets.Instance(connection);
                var sql = configuration.ToSQL_C1();
                // The ShowDate flag is passed along when the period is split; each resulting point
                // supplies the query bounds X and Y and the tick Label.
                var points = configuration.Period.ToTimePoints(configuration.ShowDate);

                foreach (var point in points)
                {
                    var data = dal.GetCallsCount(sql, point.X, point.Y);

                    if (data > RecommendedMaxY)
                        RecommendedMaxY = data;

                    // Position and count form one pair, so two points with counts of 4 and 9 join
                    // to "[0,4],[1,9]".
                    firstData.Add($"[{count},{data}]");
                    ticks.Add($"[{count}, \"{point.Label}\"]");
                    count++;
                }

                FirstLine = string.Join(",", firstData);
                HasSecondLine = configuration.CompareID > 0;
                // FirstLine already holds its own joined string, so emptying the list here only
                // prepares it for the second series.
                firstData.Clear();

                if (HasSecondLine)
                {
                    count = 0;
                    var sql2 = configuration.ToSQL_C2();

                    // The points are reused and the index starts again at 0, so the second series
                    // shares the first series' ticks.
                    foreach (var point in points)
                    {
                        var data = dal.GetCallsCount(sql2, point.X, point.Y);

                        if (data > RecommendedMaxY)
                            RecommendedMaxY = data;

                        firstData.Add($"[{count},{data}]");
                        count++;
                    }

                    SecondLine = string.Join(",", firstData);
                }

                RecommendedMaxY = GetMaxY(RecommendedMaxY);
                Ticks = string.Join(",", ticks);

                if (configuration.ShowLegend)
                {
                    // When the legend is on, both labels are requested regardless of whether a
                    // second series exists.
                    FirstLineLabel = dal.GetChartLabel(configuration.GetLabel_C1());
                    SecondLineLabel = dal.GetChartLabel(configuration.GetLabel_C2());
                }

                // Chosen colors are written into the configuration, replacing its current colors
                // on every update.
                if (configuration.RandomChartColors)
                {
                    if (HasSecondLine)
                    {
                        var colors = CallStatisticsPlusConfiguration.CallStatisticsChartColors.GetTwoRandomColors();

                        configuration.FirstChartColor = colors.Item1;
                        configuration.SecondChartColor = colors.Item2;
                    }
                    else
                    {
                        configuration.FirstChartColor = CallStatisticsPlusConfiguration.CallStatisticsChartColors.GetOneRandomColor();
                    }
                }
            }
        }

        /// <summary>
        /// Headroom grows in steps: below 10 it adds 1 (9 becomes 10), below 20 it adds 2, below
        /// 100 it adds 5, below 500 it adds 10, and otherwise it adds 50 (600 becomes 650).
        /// </summary>
        private int GetMaxY(int Y)
        {
            if (Y < 10)
                return Y + 1;
            else if (Y < 20)
                return Y + 2;
            else if (Y < 100)
                return Y + 5;
            else if (Y < 500)
                return Y + 10;
            else
                return Y + 50;
        }
    }
}
