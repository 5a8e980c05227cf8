/*
 * Describes a period by an integer type and optional from and to bounds.
 */
using System;

namespace QuataRo.Tariscope.DataViews
{
    public class DataPeriod
    {
        public int PeriodType { get; set; }
        public DateTime? PeriodFrom { get; set; }
        public DateTime? PeriodTo { get; set; }
    }
}
