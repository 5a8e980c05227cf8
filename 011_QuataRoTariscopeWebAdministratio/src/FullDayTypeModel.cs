/*
 * Describes a special calendar day with its type, a repeat-every-year flag and a description.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    using System;

    public class FullDayTypeModel
    {
        public int ID { get; set; }

        public DateTime Day { get; set; }

        /// <summary>
        /// Write-only. Text that DateTime.Parse rejects, or null, gives a fixed placeholder day
        /// instead of an exception.
        /// </summary>
        public string DayStr { set { try { Day = DateTime.Parse(value); } catch { Day = new DateTime(1900, 1, 1); } } }

        public int DayType { get; set; }

        public bool EveryYear { get; set; }

        public string Description { get; set; }
    }
}
