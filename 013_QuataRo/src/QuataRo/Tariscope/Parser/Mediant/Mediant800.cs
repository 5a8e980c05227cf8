/*
 * Parses one fixed-width Mediant 800 CDR row, reading each value from a set character offset and
 * length and then trimming it. IsValidRow accepts only rows exactly 921 characters long with a
 * known record type, which keeps every Substring call in FillFields within range. Direction comes
 * from the supplied number prefixes rather than from IP addresses. Unparsable dates and terminate
 * reasons fall back to defaults.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Mediant
{
    public class Mediant800
    {
        /// <summary>
        /// Allows a single-digit day and has one space before UTC, unlike the Mediant 1000 layout;
        /// other layouts yield DateTime.MinValue.
        /// </summary>
        private const string DateFormat = "HH:mm:ss.fff UTC ddd MMM d yyyy";
        private List<string> _prefix;
        public string SipCallId;
        public string SrcIP;
        public string DstIP;
        public string SrcNumber;
        public string DstNumber;
        public CallDirection Direction;
        public int DurationSeconds;
        public DateTime SetupTime;
        public DateTime ConnectTime;
        public DateTime ReleaseTime;
        public string CallRecordType;
        public Mediant1000TerminateReason TrmReason;

        public Mediant800(string callRow, List<string> prefix)
        {
            _prefix = prefix;
            FillFields(callRow);
        }
        private void FillFields(String callRow)
        {
            // Offsets are zero-based, e.g. the record type is characters 38–53, and numbers keep
            // only the part before '@'.
            CallRecordType = callRow.Substring(38, 16).Trim();
            SipCallId = callRow.Substring(66, 50).Trim();
            SrcNumber = callRow.Substring(212, 41).Trim().Split('@')[0];
            DstNumber = callRow.Substring(296, 41).Trim().Split('@')[0];
            SetupTime = GetDateTime(callRow.Substring(451, 35).Trim());
            ConnectTime = GetDateTime(callRow.Substring(487, 35).Trim());
            ReleaseTime = GetDateTime(callRow.Substring(523, 35).Trim());
            SrcIP = callRow.Substring(134, 20).Trim();
            DstIP = callRow.Substring(166, 20).Trim();
            Int32.TryParse(callRow.Substring(380, 5).Trim(), out DurationSeconds);
            var direction = callRow.Substring(128, 5).Trim();

            // A number counts as local when it starts with any prefix in the list.
            var sipSrc = false;
            foreach (var sip in _prefix)
            {
                if (SrcNumber.StartsWith(sip))
                {
                    sipSrc = true;
                    break;
                }
            }
            var sipDst = false;
            foreach (var sip in _prefix)
            {
                if (DstNumber.StartsWith(sip))
                {
                    sipDst = true;
                    break;
                }
            }

            // E.g. with prefixes "542" and "0542": source 5421 and destination 05422 give
            // Internal, and source 5421 with destination 7001 gives Outgoing; a call where only
            // the destination matches, or neither does, is Incoming.
            if (sipSrc && sipDst)
            {
                Direction = CallDirection.Internal;
            }
            else if (sipSrc)
            {
                Direction =  CallDirection.Outgoing;
            }
            else
            {
                Direction = CallDirection.Incoming;
            }

            TrmReason = GetTerminateReason(callRow.Substring(330, 40).Trim());
        }

        private DateTime GetDateTime(String str)
        {
            DateTime.TryParseExact(str, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime result);
            return result;
        }

        private Mediant1000TerminateReason GetTerminateReason(String str)
        {
            // Case-sensitive name match; on failure it returns the enum's zero value.
            Enum.TryParse(str, out Mediant1000TerminateReason rez);
            return rez;
        }

        public static bool IsValidRow(String callRow)
        {
            // The exact length check keeps every offset read in FillFields, up to 558, within
            // range.
            if (callRow.Length != 921)
            {
                return false;
            }

            var recordType = callRow.Substring(38, 16).Trim();

            if (!Enum.TryParse(recordType, out MediantRecordType type))
            {
                return false;
            }

            return true;
        }

        public static MediantRecordType GetRecordType(String callRow)
        {
            // Throws on an unknown type; IsValidRow tests the same slice first.
            var recordType = callRow.Substring(38, 16).Trim();

            if (!Enum.TryParse(recordType, out MediantRecordType type))
            {
                throw new Exception("Invalid record type. " + callRow);
            }

            return type;
        }
    }
}
