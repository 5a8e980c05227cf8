/*
 * Holds one imported code row with every field kept as raw text, including rates and dates, and
 * orders rows by their code string.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class CodeToImportModel : IComparable
    {
        public string Code { get; set; }

        public string Name { get; set; }

        public string RateName { get; set; }

        public string RatePerMin { get; set; }

        public string Plan { get; set; }

        public string Provider { get; set; }

        public string CallType { get; set; }

        public string Category { get; set; }

        public string FromDate { get; set; }

        public string RateFromDate { get; set; }

        public string ToDate { get; set; }

        public string RateDir { get; set; }

        /// <summary>
        /// This is a culture-sensitive string comparison, so "100" sorts before "20". An object of
        /// any other type compares as equal (0).
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is CodeToImportModel actual)
            { 
                return Code.CompareTo(actual.Code);
            }

            return 0;
        }
    }
}
