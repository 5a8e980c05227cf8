/*
 * Represents a begin–end time span with value equality, so equal spans match as dictionary keys or
 * in Distinct.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartTimePeriodModel
    {
        public DateTime Begin { get; set; }

        public DateTime End { get; set; }

        /// <summary>
        /// The default span runs from year 1900 to year 3000.
        /// </summary>
        public ChartTimePeriodModel()
        {
            Begin = new DateTime(1900, 1, 1);
            End = new DateTime(3000, 1, 1);
        }

        public ChartTimePeriodModel(DateTime begin, DateTime finish)
        {
            Begin = begin;
            End = finish;
        }

        /// <summary>
        /// Negative when End precedes Begin.
        /// </summary>
        public TimeSpan ToTimeSpan()
        {
            return End - Begin;
        }

        public override string ToString()
        {
            // Shows times only, so spans on different days can print alike.
            return Begin.ToShortTimeString() + " - " + End.ToShortTimeString();
        }

        /// <summary>
        /// A null obj or one of another type returns false.
        /// </summary>
        public override bool Equals(object? obj)
        {
            if (!(obj is ChartTimePeriodModel))
            {
                return false;
            }

            ChartTimePeriodModel chartTime = (ChartTimePeriodModel)obj;

            return chartTime.Begin == Begin &&
                chartTime.End == End;
        }

        /// <summary>
        /// Mixes in Begin then End so equal spans hash equal, matching Equals.
        /// </summary>
        public override int GetHashCode()
        {
            var hashCode = 1903003160;
            hashCode = hashCode * -1521134295 + Begin.GetHashCode();
            hashCode = hashCode * -1521134295 + End.GetHashCode();
            return hashCode;
        }
    }
}
