/*
 * Parses one pipe-delimited Mediant 1000 CDR row into public fields. The static IsValidRow and
 * GetRecordType let the caller filter rows before construction, and the constructor then splits
 * the row once and reads fixed field positions. Call direction is decided by checking whether the
 * host part of field 12 contains any entry listed in the supplied store data. Dates and terminate
 * reasons that fail to parse fall back to default values instead of throwing.
 */
using System;
using System.Globalization;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser.Parsers.Mediant;

namespace QuataRo.Tariscope.Parser.Mediant
{
    public class Mediant1000
    {
        private readonly MediantParserStoreData cdrData;
        private string _prefix;
        /// <summary>
        /// Two spaces come before UTC and the day is always two digits; a value in any other layout
        /// parses to DateTime.MinValue.
        /// </summary>
        private const string DateFormat = "HH:mm:ss.fff  UTC ddd MMM dd yyyy";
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

        public Mediant1000(string callRow, string prefix, MediantParserStoreData cdrData)
        {
            this.cdrData = cdrData;
            _prefix = prefix;
            FillFields(callRow);
        }
        private void FillFields(String callRow)
        {
            // Positions are zero-based after splitting on '|'. Numbers keep only the part before
            // '@', and field 12 must contain '@' or indexing [1] throws.
            var fields = callRow.Split('|');
            CallRecordType = fields[1].Trim();
            SipCallId = fields[3].Trim();
            SrcNumber = fields[11].Trim().Split('@')[0];
            DstNumber = fields[13].Trim().Split('@')[0];
            var dirInfo = fields[12].Trim().Split('@')[1];
            Direction = GetDirection(dirInfo);
            SetupTime = GetDateTime(fields[19].Trim());
            ConnectTime = GetDateTime(fields[20].Trim());
            ReleaseTime = GetDateTime(fields[21].Trim());
            SrcIP = fields[6].Trim();
            DstIP = fields[8].Trim();
            Int32.TryParse(fields[15].Trim(), out DurationSeconds);
            TrmReason = GetTerminateReason(fields[17].Trim());
        }

        private CallDirection GetDirection(string ip)
        {
            // With no store data or an empty Records list, every call is classified as Internal.
            if (cdrData?.Records == null || cdrData.Records.Count == 0)
            {
                return CallDirection.Internal;
            }

            // The result is Outgoing when the host text contains any listed entry as a substring,
            // otherwise Incoming; with one entry this is the same test as the loop below, e.g.
            // entry "gw1" and host "gw1:5060" give Outgoing.
            if (cdrData.Records.Count == 1)
            {
                if(!ip.Contains(cdrData.Records[0]))
                {
                    return CallDirection.Incoming;
                }

                return CallDirection.Outgoing;   
            }

            foreach (var record in cdrData.Records)
            {
                if (ip.Contains(record))
                {
                    return CallDirection.Outgoing;   
                }
            }

            return CallDirection.Incoming;
        }

        private DateTime GetDateTime(String str)
        {
            DateTime.TryParseExact(str, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime result);
            return result;
        }

        private Mediant1000TerminateReason GetTerminateReason(String str)
        {
            // The name match is case-sensitive, and an unknown name leaves rez at the enum's zero
            // value.
            Enum.TryParse(str, out Mediant1000TerminateReason rez);
            return rez;
        }

        /// <summary>
        /// A row passes only if it is at least 1000 characters long, field 1 names a
        /// MediantRecordType, field 3 (the SIP call ID) is not blank and field 38 is exactly "1".
        /// </summary>
        public static bool IsValidRow(String callRow)
        {
            if (callRow.Length < 1000)
            {
                return false;
            }
            var fields = callRow.Split('|');

            if (!Enum.TryParse(fields[1].Trim(), out MediantRecordType recordType))
            {
                return false;
            }

            if (string.IsNullOrWhiteSpace(fields[3].Trim()))
            {
                return false;
            }

            if (fields[38].Trim() != "1")
            {
                return false;
            }
                
            return true;
        }

        /// <summary>
        /// Throws on an unknown type; callers check IsValidRow first, which tests the same field.
        /// </summary>
        public static MediantRecordType GetRecordType(String callRow)
        {
            if (!Enum.TryParse(callRow.Split('|')[1].Trim(), out MediantRecordType recordType))
            {
                throw new Exception("Invalid record type. " + callRow);
            }

            return recordType;
        }
    }
}
