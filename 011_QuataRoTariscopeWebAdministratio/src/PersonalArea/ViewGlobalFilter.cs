/*
 * Holds the global view filter: period, year, month, department, and optional From and To bounds
 * kept as text, which GetFrom and GetTo turn into dates.
 */
using System;
using System.Globalization;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class ViewGlobalFilter
    {
        public int Period { get; set; }

        public int Year { get; set; }

        public int Month { get; set; }

        public string From { get; set; }

        public string To { get; set; }

        public bool FromEnabled { get; set; }

        public bool ToEnabled { get; set; }

        public int Department { get; set; }

        /// <summary>
        /// Null when disabled; From must be 14 digits, year through seconds, and null or bad text
        /// returns the 1900-01-01 fallback.
        /// </summary>
        public DateTime? GetFrom
        {
            get
            {
                if (FromEnabled)
                {
                    try
                    {
                        // A null provider means the current culture is used.
                        return DateTime.ParseExact(From, "yyyyMMddHHmmss", null);
                    }
                    catch
                    {
                        return new DateTime(1900, 1, 1);
                    }
                }
                else
                {
                    return null;
                }
            }
        }

        public DateTime? GetTo
        {
            get
            {
                if (ToEnabled)
                {
                    try
                    {
                        // Same format as GetFrom but parsed with the invariant culture; bad text
                        // also yields 1900-01-01.
                        return DateTime.ParseExact(To, "yyyyMMddHHmmss", CultureInfo.InvariantCulture);
                    }
                    catch
                    {
                        return new DateTime(1900, 1, 1);
                    }
                }
                else
                {
                    return null;
                }
            }
        }
    }
}
