/*
 * Parses PBX call records in two text layouts and saves each one as a call through DatabaseWriter.
 * ParseRow first tests a row against the simple layout regex. Otherwise it sends rows that start
 * with "00 " and have spaces at fixed positions to the hotel CIL3 reader, and it ignores all other
 * rows. Simple records carry no year. The SETYEAR command fixes one year in _Year. Without it, the
 * first ParseRow switches to current-year mode, and each simple record then gets the current year,
 * or the previous year when its month is later than today's. The hotel reader takes its two-digit
 * year from the record itself and reads fields by fixed character offsets.
 */
using QuataRo.Tariscope.Common;
using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using QuataRo.Tariscope.Parser;

namespace QuataRo.Tariscope.Parser.Equipment2
{

    public class ParserEricssonBP250 : ParserTextStream
    {
        private const string PBX_NAME = "Ericsson Business Phone 250";
        /// <summary>
        /// Returned for the EQUIPMENT command, while PBXName reports the shorter PBX_NAME.
        /// </summary>
        private const string PBX_EQUIPMENT = "Aastra BusinessPhone, Ericsson Business Phone 250, Mitel";

        /// <summary>
        /// Year given by SETYEAR; 0 means none has been given yet, and ParseRow then fills in the
        /// current year.
        /// </summary>
        private int _Year;
        /// <summary>
        /// When true, ParseRowCDRSimple works out the year from the clock for every record and
        /// ignores _Year.
        /// </summary>
        private bool _YearIsCurrent;

        /// <summary>
        /// Groups: 1 month, 2 day, 3 hour, 4 minute (from an MMddHHmm block), 5 duration as four
        /// digits or four spaces. A four-character column is skipped. Then come 6 the type letter
        /// I, J or space, 7 an optional trunk number, 8 terminator and 9 originator.
        /// </summary>
        private const string CDR_SimpleRegExp = @"^ *(0[1-9]|1[0-2])(0[1-9]|[1-2][0-9]|3[0-1])([0-1][0-9]|2[0-3])([0-5][0-9]) ([0-9]{4}| {4}) [0-9 ]{4} ([IJ ]) ([0-9]*) *([0-9]+) *([0-9]+)";

        /// <summary>
        /// Positions of space characters in string to test, that has correct generating module
        /// </summary>
        readonly int[] CIL3AndCIL4SpaceFilter = new int[] { 164, 143, 118, 113, 108, 106, 94, 92, 87, 82, 66, 64 };

        /// <summary>
        /// Values equal the group numbers in CDR_SimpleRegExp, so a member cast to int indexes
        /// Match.Groups directly.
        /// </summary>
        enum FieldsIndex
        {
            Month = 1,
            Day = 2,
            Hour = 3,
            Minute = 4,
            Duration = 5,
            Type = 6,
            OutgoingTrunk = 7,
            Terminator = 8,
            Originator = 9
        }

        #region Constructors

        public ParserEricssonBP250() : base() { }

        public ParserEricssonBP250(string connectionString)
            : base(connectionString) { }

        public ParserEricssonBP250(string connectionString, CallsController databaseWriter)
            : base(connectionString, databaseWriter) { }
        #endregion
        #region PBXPARSER
        /// <summary>
        /// SETYEAR stores the year and leaves current-year mode; execution then breaks out and
        /// still returns whatever the base parser answers for the command.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return PBX_EQUIPMENT;
                case "PREFERREDSOURCE":
                    return "TCP Client";
                case "SETYEAR":
                    // A SETYEAR of 0 leaves _Year at 0, so the next ParseRow switches back to
                    // current-year mode.
                    _Year = Convert.ToInt32(parameters[1]);
                    _YearIsCurrent = false;
                    break;
            }
            return base.CustomCommand(parameters);
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.HeuristicDuplicityChecking:
                    return true;
                case PbxParserFeature.DecadeRolloverDetection:
                    return true;
                case PbxParserFeature.FirstCDRLineBuilder:
                    return true;
                default:
                    return base.IsSupported(featureType);
            }
        }

        public override string PBXName
        {
            get
            {
                return PBX_NAME;
            }
        }
        protected override void ParseRow(string row)
        {
            // Records carry no year, so the year set by SETYEAR is used. If none was set, the
            // current year is taken for each record, or the previous year when the record's month
            // lies after the current month.
            if (_Year == 0)
            {
                _Year = System.DateTime.Now.Year;
                _YearIsCurrent = true;
            }

            // The simple layout is tested first, so a row matching it never reaches the hotel
            // check.
            if (System.Text.RegularExpressions.Regex.IsMatch(row, CDR_SimpleRegExp))
            {
                ParseRowCDRSimple(row);
                return;
            }

            // The hotel check needs spaces at every listed offset. These spaces surround the
            // fields read later: 92 and 94 around the type letter at 93, 113 and 118 around the
            // field at 114, and 143 before the CLID at 144.
            if (row.StartsWith("00 ") && TestSpaces(row, CIL3AndCIL4SpaceFilter))
            {
                //Hotel CIL3
                ParseRowCIL3Hotel(row);
                return;
            }
        }
        #endregion
        #region Format 1: Simple
        private void ParseRowCDRSimple(string str)
        {
            var call = DatabaseWriter.CreateCall();
            var m = System.Text.RegularExpressions.Regex.Match(str, CDR_SimpleRegExp);
            // Example of current-year mode: a record with month 11 read while the clock shows
            // month 2 gets the previous year, since that month has not come yet this year.
            int year = _Year;
            int month = Convert.ToInt32(m.Groups[1].Value);
            if (_YearIsCurrent)
            {
                var now = System.DateTime.Now;
                year = now.Year;
                if (month > now.Month)
                    year--;
            }
            call.CallDateTime = new System.DateTime(year, month, Convert.ToInt32(m.Groups[2].Value), Convert.ToInt32(m.Groups[3].Value), Convert.ToInt32(m.Groups[4].Value), 0);
            string v = m.Groups[5].Value;
            // Four spaces in the duration column mark the call as not answered, and the duration
            // becomes 0.
            if (System.Text.RegularExpressions.Regex.IsMatch(v, @"^ *$"))
            {
                call.RecordType = RecordTypeEnum.NotAnswered;
                v = "0";
            }
            call.CallDurationSeconds = Convert.ToInt32(v);
            v = m.Groups[6].Value;
            switch(v)
            {
                case "I":
                    call.CallDirection = CallDirection.Incoming;
                    // For incoming calls the number in the originator column is a trunk number and
                    // becomes a trunk leg, while the terminator stays the extension.
                    call.Originator = ParserCommon.FormatTrunkLeg(Convert.ToInt32(m.Groups[(int)FieldsIndex.Originator].Value));
                    call.Terminator = m.Groups[(int)FieldsIndex.Terminator].Value;
                    break;
                case "J":
                    call.CallDirection = CallDirection.Internal;
                    call.Originator = m.Groups[(int)FieldsIndex.Originator].Value;
                    call.Terminator = m.Groups[(int)FieldsIndex.Terminator].Value;
                    break;
                default:
                    call.CallDirection = CallDirection.Outgoing;
                    call.Originator = m.Groups[(int)FieldsIndex.Originator].Value;
                    // For outgoing calls the trunk column gives the terminator trunk leg, and the
                    // terminator column becomes the dialled number.
                    call.Terminator = ParserCommon.FormatTrunkLeg(Convert.ToInt32(m.Groups[(int)FieldsIndex.OutgoingTrunk].Value));
                    call.Dialnumber = m.Groups[(int)FieldsIndex.Terminator].Value;
                    break;
            }
            DatabaseWriter.Save(call);
        }
        #endregion
        #region Format Hotel CIL
        /// <summary>
        /// Copies characters from offset up to the first space, CR or LF; a space at offset gives
        /// an empty string.
        /// </summary>
        private static string GetString(string str, int offset)
        {
            string output = "";
            while (str[offset] != ' ' && str[offset] != '\r' && str[offset] != '\n')
            {
                output += str[offset++];
            }
            return output;
        }

        /// <summary>
        /// Same as the reader above but stops after len characters, so a field that fills its whole
        /// width is cut at len.
        /// </summary>
        private static string GetString(string str, int offset, int len)
        {
            string output = "";
            while (len > 0 && str[offset] != ' ' && str[offset] != '\r' && str[offset] != '\n')
            {
                output += str[offset++];
                len--;
            }
            return output;
        }
        /// <summary>
        /// Empty text returns def when ForceConvert is false. With ForceConvert true it goes to
        /// Convert.ToInt32, which throws FormatException on an empty string.
        /// </summary>
        private static int GetInt(string str, int offset, bool ForceConvert, int def = 0)
        {
            var s = GetString(str, offset);
            if (!ForceConvert && s == "")
                return def;
            return Convert.ToInt32(s);
        }
        private static int GetInt(string str, int offset, int len, bool ForceConvert, int def = 0)
        {
            var s = GetString(str, offset, len);
            if (!ForceConvert && s == "")
                return def;
            return Convert.ToInt32(s);
        }

        /// <summary>
        /// An empty list, an offset past the end, or any non-space at a listed offset gives false.
        /// Since 164 is checked first, any row shorter than 165 characters fails on the first test.
        /// </summary>
        private static bool TestSpaces(string str, int[] lst)
        {
            if (!lst.Any())
                return false;
            foreach (var i in lst)
            {
                if (i >= str.Length)
                    return false;
                if (str[i] != ' ')
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Reads one hotel CIL3 record by fixed offsets. The record's stamp marks the end of the
        /// call, so the start time is worked back from the duration.
        /// </summary>
        private void ParseRowCIL3Hotel(string str)
        {
            var Call = DatabaseWriter.CreateCall();

            //Call time is set onLine end. Betfore end is busy signall and duration highlights period between setup time and busy signal and cost
            var Time = GetString(str, 7, 6) + GetString(str, 14, 4);
            // Six characters at 7 (yyMMdd) and four at 14 (HHmm) are joined into yyMMddHHmm, so
            // the year comes from the record and not from _Year.
            DateTime Dat = DateTime.ParseExact(Time, "yyMMddHHmm", CultureInfo.InvariantCulture);

            // One hour digit at 24, two minute digits at 25 and two second digits at 27; for
            // example "10523" gives 1*3600 + 5*60 + 23 = 3923 seconds. A blank position reads as
            // 0.
            Call.CallDurationSeconds = GetInt(str, 24, 1, false) * 3600 + GetInt(str, 25, 2, false) * 60 + GetInt(str, 27, 2, false);
            Call.CallDateTime = Dat.AddSeconds(-1 * Call.CallDurationSeconds);
            // Start time keeps whole minutes only: an end of 10:30 minus 3923 seconds is 09:24:37,
            // stored as 09:24:00.
            Call.CallDateTime = Call.CallDateTime.AddSeconds(-1 * Call.CallDateTime.Second);

            if (Call.CallDurationSeconds == 0)
                Call.RecordType = RecordTypeEnum.NotAnswered;

            Call.Originator = GetString(str, 19, 4);
            // Single type letter at offset 93, which the space check has bracketed with spaces.
            string CallType = GetString(str, 93, 1);

            switch (CallType)
            {
                case "a":
                case "n":
                case "m":
                    //WakeUp call
                    Call.CallDirection = CallDirection.Outgoing;
                    Call.Originator = GetString(str, 19, 4);

                    // If dialed number is empty, we use location instead
                    string Value = GetString(str, 119);
                    // When the field at 119 is blank, the field at 40 is used as the dialled
                    // number.
                    if (Value.IsNullOrEmpty())
                    {
                        Value = GetString(str, 40);
                    }
                    Call.Dialnumber = Value;
                    // The terminator is a trunk leg built from the fields at 114 and 109.
                    Call.Terminator = ParserCommon.FormatTrunkLeg(GetString(str, 114), GetString(str, 109));
                    break;
                case "A":
                    //From

                    Call.CallDirection = CallDirection.Incoming;
                    Call.CLID = GetString(str, 144);
                    Call.Terminator = GetString(str, 40);
                    // For incoming calls the four characters at 19 are converted with
                    // ForceConvert, so a blank value throws instead of giving trunk 0.
                    Call.Originator = ParserCommon.FormatTrunkLeg(GetInt(str, 19, 4, true));
                    break;
                case "Q":
                    //To
                    Call.CallDirection = CallDirection.Internal;
                    // For internal calls the originator stays the extension read at 19.
                    Call.Terminator = GetString(str, 40);
                    break;
                default:
                    // Any other type letter throws, and no call is saved for that row.
                    throw new System.FormatException("Unknown type of call");
            }

            DatabaseWriter.Save(Call);
        }

        /// <summary>
        /// Reads a hotel CIL2 record with the same offsets and cases as the CIL3 reader. The one
        /// difference is that a nonzero duration here also sets RecordType to Regular explicitly.
        /// </summary>
        private void ParseRowCIL2Hotel(string str)
        {
            var call = DatabaseWriter.CreateCall();

            //Call time is set onLine end. Betfore end is busy signall and duration highlights period between setup time and busy signal and cost
            var Time = GetString(str, 7, 6) + GetString(str, 14, 4);
            DateTime Dat = DateTime.ParseExact(Time, "yyMMddHHmm", CultureInfo.InvariantCulture);

            call.CallDurationSeconds = GetInt(str, 24, 1, false) * 3600 + GetInt(str, 25, 2, false) * 60 + GetInt(str, 27, 2, false);
            call.CallDateTime = Dat.AddSeconds(-1 * call.CallDurationSeconds);
            call.CallDateTime = call.CallDateTime.AddSeconds(-1 * call.CallDateTime.Second);
            if (call.CallDurationSeconds == 0)
                call.RecordType = RecordTypeEnum.NotAnswered;
            else
                call.RecordType = RecordTypeEnum.Regular;
            call.Originator = GetString(str,19,4);
            string CallType = GetString(str, 93, 1);
            string Value;

            switch (CallType)
            {
                case "a":
                case "n":
                case "m":
                    //WakeUp call
                    call.CallDirection = CallDirection.Outgoing;
                    call.Originator = GetString(str, 19, 4);

                    // If dialed number is empty, we use location instead
                    Value = GetString(str, 119);
                    if (Value.IsNullOrEmpty())
                    {
                        Value = GetString(str, 40);
                    }
                    call.Dialnumber = Value;
                    call.Terminator = ParserCommon.FormatTrunkLeg(GetString(str, 114), GetString(str, 109));
                    break;
                case "A":
                    //From

                    call.CallDirection = CallDirection.Incoming;
                    call.CLID = GetString(str, 144);
                    call.Terminator = GetString(str, 40);
                    call.Originator = ParserCommon.FormatTrunkLeg(GetInt(str, 19, 4, true));
                    break;
                case "Q":
                    //To
                    call.CallDirection = CallDirection.Internal;
                    call.Terminator = GetString(str, 40);
                    break;
                default:
                    throw new System.FormatException("Unknown type of call");
            }

            DatabaseWriter.Save(call);
        }
        #endregion
    }
}
