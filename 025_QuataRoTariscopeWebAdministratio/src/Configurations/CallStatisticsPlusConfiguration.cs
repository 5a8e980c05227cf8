/*
 * Settings for an extended call-statistics chart widget. It has the same members as
 * CallStatisticsConfiguration, including its own copy of the nested colour picker, plus Field,
 * Compare and Value. Defaults match that class: the IDs and CompareID are -1, the period is
 * LastHour, AllDirections is true with Direction at Outgoing, and the two chart colours are fixed.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;

using QuataRo.Tariscope.Common;

using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class CallStatisticsPlusConfiguration : IConfiguration
    {
        public class CallStatisticsChartColors
        {
            /// <summary>
            /// Palette of 34 hex colour strings kept separately from the list in
            /// CallStatisticsConfiguration, so a change to one list leaves the other as it was.
            /// </summary>
            private static List<string> colors = new List<string>() {
                        "#FFB900", "#C30052", "#E74856", "#6B69D6", "#0078D7", "#038387", "#0099BC", "#DA3B01", "#FF8C00",
                        "#E3008C", "#E81123", "#8764B8", "#0063B1", "#00B294", "#2D7D9A", "#EF6950", "#F7630C", "#BF0077",
                        "#EA005E", "#744DA9", "#8E8CD8", "#018574", "#00B7C3", "#D13438", "#68768A", "#C239B3", "#CA5010",
                        "#B146C2", "#00CC6A", "#FF4343", "#9A0089", "#881798", "#10893E", "#107C10"
                    };

            /// <summary>
            /// Seeds a new Random from the clock ticks cast to int, so calls within the same tick
            /// return the same colour.
            /// </summary>
            public static string GetOneRandomColor()
            {
                var rnd1 = new Random((int)DateTime.Now.Ticks);
                return colors[rnd1.Next(0, colors.Count - 1)];
            }

            /// <summary>
            /// One Random yields both indexes in turn, so the pair can hold the same colour.
            /// </summary>
            public static Tuple<string, string> GetTwoRandomColors()
            {
                var rnd1 = new Random((int)DateTime.Now.Ticks);
                var index1 = rnd1.Next(0, colors.Count - 1);
                var index2 = rnd1.Next(0, colors.Count - 1);
                return new Tuple<string, string>(colors[index1], colors[index2]);
            }
        }

        public int NodeID { get; set; } = -1;

        public int DeviceID { get; set; } = -1;

        public int DepartmentID { get; set; } = -1;

        public int AbonentID { get; set; } = -1;

        public bool IncludeSubDepartments { get; set; }

        public string FirstChartColor { get; set; } = "#00B294";

        public string SecondChartColor { get; set; } = "#0078D7";

        public bool ShowLegend { get; set; }

        public bool RandomChartColors { get; set; }

        public CallStatisticsPeriodEnum Period { get; set; } = CallStatisticsPeriodEnum.LastHour;

        public bool AllDirections { get; set; } = true;

        public CallDirection Direction { get; set; } = CallDirection.Outgoing;

        public bool ShowDate { get; set; }

        public int CompareID { get; set; } = -1;

        /// <summary>
        /// Field, Compare and Value have no initializers, so they start as null,
        /// CompareType.Equally (0) and null.
        /// </summary>
        public string Field { get; set; }

        public CompareType Compare { get; set; }

        public string Value { get; set; }
    }
}
