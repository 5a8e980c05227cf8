/*
 * Wraps one fixed-width text call record and reads each field by character position every time its
 * property is accessed. Static checks accept data rows of exactly 264 characters that start with
 * 12 digits and a space, and separate 11-character call-date lines. Call direction is inferred
 * from how long the dialed and calling numbers are.
 */
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.Common;
using System;
using System.Globalization;

namespace QuataRo.Tariscope.Parser
{
    public class AvayaSessionManagerTxtCall : IAvayaSessionManagerCall
    {
        string _row;
        public AvayaSessionManagerTxtCall(string row)
        {
            _row = row;
        }
        /// <summary>
        /// With no date in the format, ParseExact puts the HHmm time on the current date.
        /// </summary>
        public DateTime CallTime => DateTime.ParseExact(_row.Substring(0, 4), "HHmm", CultureInfo.InvariantCulture);

        /// <summary>
        /// The 8 characters are zero-padded to 9 to fit "HHmmssfff". For example, "01230450"
        /// becomes "001230450", which is 12 min 30.450 s and is truncated to 750 seconds.
        /// </summary>
        public int Duration => (int)DateTime.ParseExact("0" +_row.Substring(4, 8), "HHmmssfff", CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds;

        public string ConditionCode => _row.Substring(12, 1);

        /// <summary>
        /// DialNumber starts at index 14, after the space that IsValidCall requires at index 13.
        /// </summary>
        public string DialNumber => _row.Substring(14, 15).Trim();

        public string CallingNumber => _row.Substring(30, 15).Trim();

        public string TerminatingSIP => _row.Substring(46, 32).Trim();

        public string OriginatingSIP => _row.Substring(79, 32).Trim();

        public string FeatureFlag => _row.Substring(112, 1);

        public string BCC => _row.Substring(114, 1);

        public string MAUUI => _row.Substring(115, 1);

        public string ResourceFlag => _row.Substring(116, 1);

        public string Bandwidth => _row.Substring(118, 2).Trim();

        public string AvGSID => _row.Substring(121, 36).Trim();

        public string CallingPartyIP => _row.Substring(158, 15).Trim();

        public string CalledPartyIP => _row.Substring(174, 15).Trim();

        public string CallUsageVoice => _row.Substring(190, 1);

        public string CallUsageVideo => _row.Substring(191, 1);

        public string CallUsageFax => _row.Substring(192, 1);

        public string CallUsageText => _row.Substring(193, 1);

        public string CallUsageOther => _row.Substring(194, 1);

        public string Codec => _row.Substring(196, 3).Trim();

        public string CallingPartyTenantId => _row.Substring(200, 32).Trim();

        public string CalledPartyTenantId => _row.Substring(232, 32).Trim();

        public string CarriageReturn => _row.Substring(264, 1);

        public string LineFeed => _row.Substring(265, 1);

        public static bool IsValidCall(string row)
        {
            if (row.IsNullOrEmpty()) return false;
            if (row.IsNullOrWhitespace()) return false;
            // The length must be exactly 264 characters.
            if (row.Length != 264) return false;

            Int64 number;
            // The first 12 characters hold the call time and the duration, and both must be
            // numeric.
            if (!Int64.TryParse(row.Substring(0, 12), out number)) return false;
            if (row.Substring(13, 1) != " ") return false;
            return true;
        }

        /// <summary>
        /// Accepts an 11-character line with numbers at indexes 0–1 and 9–10, a space at index 5,
        /// and "MM/dd" at indexes 6–10. The date gets the current year. An impossible month or day
        /// makes ParseExact throw instead of returning false.
        /// </summary>
        public static bool IsValidCallDate(string row, out DateTime date)
        {
            date = default(DateTime);
            if (row.IsNullOrEmpty()) return false;
            if (row.IsNullOrWhitespace()) return false;
            if (row.Length != 11) return false;

            int hours;
            if (!Int32.TryParse(row.Substring(0, 2), out hours)) return false;
            int minutes;
            if (!Int32.TryParse(row.Substring(9, 2), out minutes)) return false;
            if (row.Substring(5, 1) != " ") return false;

            date = DateTime.ParseExact(row.Substring(6, 5), "MM/dd", CultureInfo.InvariantCulture);
            return true;
        }

        /// <summary>
        /// A number of five characters or fewer counts as local. For example, dialed "1234" with
        /// calling "5551234567" is Outgoing, both local is Internal, only the dialed number local
        /// is Incoming, and both longer is Transit.
        /// </summary>
        public CallDirection GetCallDirection()
        {
            CallDirection callDir = CallDirection.Unknown;
            if (DialNumber.Length <=5 && CallingNumber.Length <= 5)
            {
                callDir = CallDirection.Internal;
            }
            else if (CallingNumber.Length <= 5)
            {
                callDir = CallDirection.Outgoing;
            }
            else if (DialNumber.Length <= 5)
            {
                callDir = CallDirection.Incoming;
            }
            else if (DialNumber.Length >= 5 && CallingNumber.Length >= 5)
            {
                callDir = CallDirection.Transit;
            }

            return callDir;
        }

    }
}
