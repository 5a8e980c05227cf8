/*
 * Holds connection, progress and dialing-code settings shared by the worker and saved as JSON. The
 * constructor sets defaults, while CountryCode, RegionCode and TerminatorPrefix start null.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Models
{
    public class Settings
    {
        public Settings()
        {
            // -1 marks no saved position, so GetLastID falls back to a lookup from LastIDDate,
            // which defaults to construction time.
            LastID = -1;
            Port = 21;
            Host = "localhost";
            IsOn = false;
            DatabaseName = "database_single";
            LongDistanceCode = "0";
            InternationalCode = "0";
            TimeDifferenceMinutes = 0;
            LastIDDate = DateTime.Now;
            UpdateIntervalSec = 2;
            SqlTimeoutSec = 60;
            PostgreTimeoutSec = 60;
        }
        public bool IsOn { get; set; }

        public string Host { get; set; }

        public int Port { get; set; }

        public string DatabaseName { get; set; }

        public long LastID { get; set; }

        public int PBXID { get; set; }

        public DateTime LastIDDate { get; set; }

        public string CountryCode { get; set; }

        public string RegionCode { get; set; }

        public string LongDistanceCode { get; set; }

        public string InternationalCode { get; set; }

        public string TerminatorPrefix { get; set; }

        /// <summary>
        /// Read-only concatenation used by FixCLID; with the default codes "0" and "0" it is "00".
        /// </summary>
        public string Codes { 
            get 
            {
                return LongDistanceCode + InternationalCode;
            }
        }

        /// <summary>
        /// Minutes added to Tariscope call times before they are compared with TCX start and answer
        /// times.
        /// </summary>
        public int TimeDifferenceMinutes { get; set; }

        public int UpdateIntervalSec { get; set; }

        public int SqlTimeoutSec { get; set; }

        public int PostgreTimeoutSec { get; set; }
    }
}
