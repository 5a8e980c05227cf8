/*
 * Turns the text output of a Coral FlexiCom PBX into CallItem objects and saves them through
 * DatabaseWriter. ParseRow drops rows that match none of the known record row shapes. It learns
 * how many rows make up one record by counting from one date-led row to the next, then buffers
 * rows in RecordBuffer and passes each complete record to ParseRecord. The first complete record
 * selects one of eleven static column layouts through DetectRecordType, and that layout is cached
 * in RecordType for every later record. The learned row count and layout live in instance fields
 * that are never reset, so they hold for the life of the parser.
 */
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using System.Globalization;
using System.Linq;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Overrides ParseRow from ParserTextStream. Records are fixed-column text that may span one to
    /// three rows, described by the FieldInfo tables at the end of the class.
    /// </summary>
    public class ParserFlexicom :
        ParserTextStream
    {
        /// <summary>
        /// Returned by PBXName. CustomCommand answers "EQUIPMENT" with its own literal, which
        /// differs in capitalisation.
        /// </summary>
        private const string PBX_NAME = "Coral FlexiCom";

        /// <summary>
        /// Number of rows per record. It is 0 while still being learned and is set once, when the
        /// first row of the second record arrives. After that it never changes.
        /// </summary>
        private int _rowsPerRecord = 0;
        /// <summary>
        /// Layout chosen from the first complete record. ParseRecord compares it against the
        /// RecType tables by reference, so it must always hold one of those static instances, never
        /// a copy.
        /// </summary>
        private Dictionary<FieldName, FieldInfo> RecordType = null;
        /// <summary>
        /// Rows counted so far in the first record during learning. It stays 0 until the first
        /// date-led row has been seen.
        /// </summary>
        private int _currentRowsPerRecord = 0;

        /// <summary>
        /// Rows waiting to form a complete record. Once learning ends it holds fewer than
        /// _rowsPerRecord rows between calls.
        /// </summary>
        private readonly List<string> RecordBuffer = new List<string>();

        public ParserFlexicom() : base() { }
        public ParserFlexicom(string connectionString) : base(connectionString) { }
        public ParserFlexicom(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }

        /// <summary>
        /// Only parameters[0] is inspected. The two keys below are answered here and every other
        /// key goes to the base class.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "Coral Flexicom";
                case "PREFERREDSOURCE":
                    return "TCP Client";
            }
            return base.CustomCommand(parameters);
        }

        /// <summary>
        /// Features decided for this PBX. Any other feature falls back to the base class answer.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.CanDetectInternalCalls: return true;
                case PbxParserFeature.Encrypted: return false;
                case PbxParserFeature.PPPResolvesClid: return true;
            }

            return base.IsSupported(featureType);
        }

        public override string PBXName { get { return PBX_NAME; } }

        /// <summary>
        /// Trace for two-row records A1 A2 B1 B2. A1 is date-led, so the counter becomes 1. A2
        /// raises it to 2. B1 is date-led, so _rowsPerRecord becomes 2. Every row is buffered along
        /// the way, so B1 makes the buffer [A1,A2,B1]. A1 and A2 are parsed and the buffer drops to
        /// [B1].
        /// </summary>
        protected override void ParseRow(string row)
        {
            // Headers, separators and blank lines are rejected here, so they never affect the
            // learned row count.
            if (!IsValidRecordRow(row))
                return;

            // Learning phase. It is skipped entirely once the row count is known.
            if (_rowsPerRecord < 1)
            {
                if (IsFirstRowOfRecord(row))
                {
                    // The first date-led row opens the first record.
                    if (_currentRowsPerRecord == 0)
                    {
                        _currentRowsPerRecord = _currentRowsPerRecord + 1;
                    }
                    else
                    {
                        // The next date-led row closes the first record, and the rows counted so
                        // far become the record size. A one-row format gives 1 here.
                        _rowsPerRecord = _currentRowsPerRecord;
                    }
                }
                else
                {
                    // Rows that arrive before any date-led row cannot be placed in a record and
                    // are discarded.
                    if (_currentRowsPerRecord != 0)
                        _currentRowsPerRecord = _currentRowsPerRecord + 1;
                    else
                        return;
                }
            }
            // Rows seen during learning are buffered too, so the first record is parsed once its
            // size is known.
            ParseOneRow(row, false);
        }
        /// <summary>
        /// Appends the row and, when enough rows are buffered, parses the oldest _rowsPerRecord of
        /// them as one record. Rows belonging to the next record remain in the buffer.
        /// </summary>
        private void ParseOneRow(string row, bool lastRow)
        {
            RecordBuffer.Add(row);
            if (_rowsPerRecord > 0 && RecordBuffer.Count >= _rowsPerRecord)
            {
                // Take(...).ToList() makes a separate list, so the RemoveRange that follows does
                // not change the record being parsed.
                ParseRecord(RecordBuffer.Take(_rowsPerRecord).ToList());
                RecordBuffer.RemoveRange(0, _rowsPerRecord);
            }

            if (lastRow)
                ParseRecord(RecordBuffer.Take(_rowsPerRecord).ToList());
        }
        /// <summary>
        /// A record starts with an "MM/dd" date at column 0 or column 6, the two date positions
        /// used by the layouts. The row needs at least 11 characters for the second check.
        /// </summary>
        private static bool IsFirstRowOfRecord(string row)
        {
            return
                DateTime.TryParseExact(row.Substring(0, 5), "MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out var _) ||
                DateTime.TryParseExact(row.Substring(6, 5), "MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out var _);
        }
        /// <summary>
        /// Reads one record with the cached layout and saves it as a call. Any exception is logged
        /// and only this record is lost.
        /// </summary>
        private void ParseRecord(List<string> record)
        {
            try
            {
                // Detection runs only once. If it returns null (for example, for four-row
                // records), the field stays null, the lookups below throw, and detection is tried
                // again on the next record.
                if (RecordType == null)
                    RecordType = DetectRecordType(record);

                CallItem ci = DatabaseWriter.CreateCall();
                // The "INT" marker is checked first and overrides the direction flag. "Y" means
                // the call is incoming, and anything else counts as outgoing. A layout without an
                // InternalCall entry is never treated as internal.
                ci.CallDirection =
                    RecordType.TryGetValue(FieldName.InternalCall, out FieldInfo fiInternal) && fiInternal.GetStringValue(record) == "INT" ? CallDirection.Internal :
                    RecordType[FieldName.CallDirection].GetStringValue(record) == "Y" ? CallDirection.Incoming :
                    CallDirection.Outgoing;

                // GetDateTimeValue throws on a malformed date, which drops the record through the
                // catch below.
                DateTime dt = RecordType[FieldName.Date].GetDateTimeValue(record);
                TimeSpan ts = RecordType[FieldName.Time].GetTimeSpanValue(record);
                // The "MM/dd" field has no year, so ParseExact fills in the current year. A date
                // still ahead belongs to the previous year.
                ci.CallDateTime = (dt > DateTime.Today ? dt.AddYears(-1) : dt) + ts;

                // Colons are removed and the digits padded to six before parsing as hhmmss. For
                // example, "1:02:03" becomes 10203, then "010203", which gives 1 h 2 min 3 s, or
                // 3723 seconds.
                ci.CallDurationSeconds = (int)RecordType[FieldName.CallDuration].GetTimeSpanCallDurationValue(record).TotalSeconds;

                // Internal calls keep these empty defaults, since no trunk is involved.
                int trunkNum = 0;
                string trunkLeg = "";
                string clid = "";
                if (ci.CallDirection == CallDirection.Outgoing || ci.CallDirection == CallDirection.Incoming)
                {
                    // GetInt32Value returns 0 when the columns are not numeric, so a blank trunk
                    // field gives group and number 0.
                    int trunkGroupNum = RecordType[FieldName.TrunkGroup].GetInt32Value(record);
                    trunkNum = RecordType[FieldName.TrunkNumber].GetInt32Value(record);
                    trunkLeg = ParserCommon.FormatTrunkLeg(trunkGroupNum, trunkNum);

                    // Only layouts with a CPN entry supply a caller number. Dashes are removed, so
                    // "555-1234" becomes "5551234".
                    if (RecordType.TryGetValue(FieldName.CPN, out FieldInfo fiCPN))
                        clid = fiCPN.GetStringValue(record).Replace("-", string.Empty);
                }

                string stationNumber = RecordType[FieldName.StationNumber].GetStringValue(record);

                string stationNumber2 = "";
                #region StationNumber2 Handling
                {
                    if (ci.CallDirection == CallDirection.Internal)
                    {
                        // Only layout Eleven defines StationNumber2, and only that layout can
                        // yield an internal direction.
                        stationNumber2 = RecordType[FieldName.StationNumber2].GetStringValue(record);
                    }
                }
                #endregion

                string dialnumber;
                // Only layouts Two and Four split the dialled number. There, the 7 characters at
                // column 64 of the first row are joined with the rest of the second row from
                // column 64.
                if (RecordType.TryGetValue(FieldName.Dialnumber2, out FieldInfo tmp))
                    dialnumber = RecordType[FieldName.Dialnumber1].GetStringValue(record) + tmp.GetStringValue(record);
                else
                    dialnumber = RecordType[FieldName.Dialnumber1].GetStringValue(record);

                // Layouts One to Four store the caller's number for incoming calls in the
                // dialled-number columns, so it becomes the CLID. These layouts have no
                // InternalCall entry, so they need no internal case.
                if (RecordType == RecTypeOne ||
                    RecordType == RecTypeTwo ||
                    RecordType == RecTypeThree ||
                    RecordType == RecTypeFour)
                {
                    switch (ci.CallDirection)
                    {
                        case CallDirection.Incoming:
                            ci.Originator = trunkLeg;
                            ci.Terminator = stationNumber;
                            ci.CLID = dialnumber;
                            break;

                        case CallDirection.Outgoing:
                            ci.Originator = stationNumber;
                            ci.Terminator = trunkLeg;
                            ci.Dialnumber = dialnumber;
                            break;
                    }
                }

                // Layouts Five to Eleven take the CLID from the CPN field instead. Layout Ten has
                // the same columns as Three, and only its membership in this group makes it behave
                // differently.
                if (RecordType == RecTypeFive ||
                   RecordType == RecTypeSix ||
                   RecordType == RecTypeSeven ||
                   RecordType == RecTypeEight ||
                   RecordType == RecTypeNine ||
                   RecordType == RecTypeTen ||
                   RecordType == RecTypeEleven)
                {
                    switch (ci.CallDirection)
                    {
                        case CallDirection.Incoming:
                            ci.Originator = trunkLeg;
                            ci.Terminator = stationNumber;
                            ci.CLID = clid;
                            break;

                        case CallDirection.Outgoing:
                            ci.Originator = stationNumber;
                            ci.Terminator = trunkLeg;
                            ci.Dialnumber = dialnumber;
                            break;

                        case CallDirection.Internal:
                            ci.Originator = stationNumber;
                            ci.Terminator = stationNumber2;
                            ci.Dialnumber = dialnumber;
                            break;
                    }
                }

                // Reached only if every field read above succeeded.
                DatabaseWriter.Save(ci);
            }
            catch (Exception ex)
            {
                // The exception is swallowed, so parsing continues with the next buffered record.
                Logger.Exception(ex);
            }
        }
        /// <summary>
        /// The number of rows in a record picks the family of layouts, and probes of specific
        /// columns choose within it. Within each family, the first check that matches wins. Any
        /// count other than 1, 2 or 3 returns null.
        /// </summary>
        private static Dictionary<FieldName, FieldInfo> DetectRecordType(IList<string> rows)
        {
            switch (rows.Count)
            {
                case 1:
                    // A row too short to reach column 112 has no note.
                    string note = rows[0].Length > 112 ? rows[0].Substring(112, 1) : "";
                    // An "INT" marker at column 21, or one of the listed note letters, marks the
                    // single-row layout that can carry internal calls.
                    if (rows[0].Substring(21, 3) == "INT" || note == "N" || note == "I" || note == "L" || note == "P" || note == "U")
                        return RecTypeEleven;

                    // A number at column 122 means the single-row layout with a CPN on the same
                    // line. Blank or missing columns fall through to layout One.
                    FieldInfo tmp = RecTypeSeven[FieldName.CPN];
                    if (rows[tmp.Line].Length > tmp.Position && long.TryParse(rows[tmp.Line].Substring(tmp.Position, tmp.Length).Trim(), out long _))
                        return RecTypeSeven;

                    return RecTypeOne;

                case 2:
                    // A date at column 6 selects layouts Two, Three, Five or Ten. Otherwise the
                    // date is assumed to be at column 0, which gives layouts Six, Eight or Nine.
                    FieldInfo chk72 = RecTypeTwo[FieldName.Date];
                    if (DateTime.TryParseExact(rows[chk72.Line].Substring(chk72.Position, chk72.Length), "MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime _))
                    {
                        FieldInfo forChk81 = RecTypeFive[FieldName.CPN];
                        // After Trim, a blank field fails long.TryParse, and so does a number
                        // written with dashes. Only a plain digit run counts as a CPN here.
                        if (long.TryParse(rows[forChk81.Line].Substring(forChk81.Position, forChk81.Length).Trim(), out long _))
                        {
                            return RecTypeFive;
                        }

                        // Layout Five is tried before Three because its CPN sits at column 10 of
                        // the second row rather than column 43.
                        FieldInfo forChk83 = RecTypeThree[FieldName.CPN];
                        if (long.TryParse(rows[forChk83.Line].Substring(forChk83.Position, forChk83.Length).Trim(), out long _))
                        {
                            FieldInfo fi = RecTypeThree[FieldName.Dialnumber1];
                            // With a CPN at column 43, a dialled number starting with a digit at
                            // column 63 gives layout Ten. Any other first character gives layout
                            // Three.
                            if (char.IsDigit(rows[fi.Line].Substring(fi.Position)[0]))
                                return RecTypeTen;
                            else
                                return RecTypeThree;
                        }
                        else
                            return RecTypeTwo;
                    }

                    // A number at column 3 of the second row gives layout Nine.
                    FieldInfo chk92 = RecTypeNine[FieldName.CPN];
                    if (long.TryParse(rows[chk92.Line].Substring(chk92.Position, chk92.Length).Trim(), out long _))
                        return RecTypeNine;

                    FieldInfo chk71 = RecTypeEight[FieldName.CPN];
                    // Layout Eight is chosen only by the second row being long enough to hold its
                    // CPN, not by the content of that field.
                    if (rows[chk71.Line].Length >= chk71.Position + chk71.Length)
                        return RecTypeEight;

                    return RecTypeSix;

                case 3:
                    // Only one layout has three rows, so no probing is needed.
                    return RecTypeFour;
            }

            return null;
        }
        /// <summary>
        /// Accepts a row if it matches any one of several fixed-column shapes of record rows and
        /// rejects everything else. Each length guard is checked against the start column of the
        /// substrings that follow it.
        /// </summary>
        private static bool IsValidRecordRow(string row)
        {
            if (row.IsNullOrWhitespace())
                return false;
            // Rows with "INT" at column 21 and "---" at column 28 are rejected before any shape
            // test, even if a later test would accept them. The single & evaluates both
            // substrings.
            if (row.Length > 30 && row.Substring(21, 3) == "INT" & row.Substring(28, 3) == "---")
                return false;

            if (row.Length > 7)
            {
                // Letter at column 2 followed by four digits, with columns 13 to 16 blank.
                if (char.IsLetter(row, 2) && int.TryParse(row.Substring(3, 4), out int _) && row.Substring(13, 4).IsNullOrWhitespace())
                    return true;

                // Letters at columns 0 and 3 and three digits at columns 4 to 6, with columns 21
                // to 24 blank.
                if (char.IsLetter(row, 0) && char.IsLetter(row, 3) && int.TryParse(row.Substring(4, 3), out int _) && row.Substring(21, 4).IsNullOrWhitespace())
                    return true;
            }

            if (row.Length > 14)
            {
                // Same date test as IsFirstRowOfRecord, so every row that starts a record passes
                // here.
                if (DateTime.TryParseExact(row.Substring(0, 5), "MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime _) ||
                    DateTime.TryParseExact(row.Substring(6, 5), "MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime _))
                    return true;

                // Letters at columns 6 and 9 followed by four digits at columns 10 to 13.
                if (char.IsLetter(row, 6) && char.IsLetter(row, 9) && int.TryParse(row.Substring(10, 4), out int _))
                    return true;
            }

            if (row.Length > 19)
            {
                // Two four-character fields at columns 4 and 15. A row passes if both are
                // integers, or if one is "---" and the other an integer.
                string row4 = row.Substring(4, 4).Trim();
                string row15 = row.Substring(15, 4).Trim();

                if (row4 == "---" && int.TryParse(row15, out int _))
                    return true;
                if (row15 == "---" && int.TryParse(row4, out int _))
                    return true;
                if (int.TryParse(row4, out int _) && int.TryParse(row15, out int _))
                    return true;
            }

            // Blank at columns 0 to 4 and 26 to 30, with a digit at column 13.
            if (row.Length > 32 &&
                row.Substring(0, 5).IsNullOrWhitespace() &&
                row.Substring(26, 5).IsNullOrWhitespace() &&
                char.IsDigit(row, 13))
                return true;

            // Integer at columns 21 to 24 with columns 59 to 63 blank.
            if (row.Length > 64 && int.TryParse(row.Substring(21, 4), out int _) && row.Substring(59, 5).IsNullOrWhitespace())
                return true;

            if (row.Length > 67)
            {
                // Columns 54 to 63 blank, followed by either an integer or "---" at columns 64 to
                // 67.
                if (row.Substring(54, 10).IsNullOrWhitespace() && int.TryParse(row.Substring(64, 4), out int _))
                    return true;

                if (row.Substring(54, 10).IsNullOrWhitespace() && row.Substring(64, 4) == "---")
                    return true;
            }

            return false;
        }

        #region RecordTypeConst
        /// <summary>
        /// Numeric values for FieldName, so each enum member has a fixed value.
        /// </summary>
        private const int DATE = 0;
        private const int TIME = 1;
        private const int TRUNK_GROUP = 2;
        private const int TRUNK_NUMBER = 3;
        private const int STATION_NUMBER = 4;
        private const int CLID = 5;
        private const int DIALNUMBER1 = 6;
        private const int DIALNUMBER2 = 7;
        private const int CALL_DURATION = 8;
        private const int CALL_DIRECTION = 9;
        private const int CPN = 10;
        private const int INTERNAL_CALL = 11;
        private const int STATION_NUMBER_2 = 12;

        /// <summary>
        /// Single row with the date at column 6 and the dialled number running from column 64 to
        /// the end of the row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeOne = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 60, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 64, Length = 100, Line = 0 } }
        };

        /// <summary>
        /// Two rows with the same first-row columns as One. The dialled number continues on the
        /// second row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeTwo = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 60, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 64, Length = 7, Line = 0 } },
            { FieldName.Dialnumber2, new FieldInfo { Position = 64, Length = 100, Line = 1 } }
        };

        /// <summary>
        /// Two rows. The dialled number starts at column 63, and the CPN is at column 43 of the
        /// second row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeThree = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 60, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 63, Length = 100, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 43, Length = 15, Line = 1 } }
        };

        /// <summary>
        /// Three rows. The direction flag moves to column 61, the dialled number is split as in
        /// Two, and the CPN is on the third row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeFour = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 61, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 64, Length = 7, Line = 0 } },
            { FieldName.Dialnumber2, new FieldInfo { Position = 64, Length = 100, Line = 1 } },
            { FieldName.CPN, new FieldInfo { Position = 43, Length = 15, Line = 2 } }
        };

        /// <summary>
        /// Two rows, as in One, with a CPN at column 10 of the second row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeFive = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 60, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 64, Length = 100, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 10, Length = 15, Line = 1 } }
        };

        /// <summary>
        /// Two rows with every first-row column shifted 6 left, so the date is at column 0. The CPN
        /// is at column 4 of the second row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeSix = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 0, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 7, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 14, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 54, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 22, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 28, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 42, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 58, Length = 100, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 4, Length = 15, Line = 1 } }
        };

        /// <summary>
        /// Single row with a 15-character dialled number and the CPN at column 122 of the same row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeSeven = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 60, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 64, Length = 15, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 122, Length = 15, Line = 0 } }
        };

        /// <summary>
        /// Two rows with the date at column 0. The direction flag is at column 42, and the station
        /// number is read from the second row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeEight = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 0, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 7, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 14, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 42, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 22, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 28, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 20, Length = 9, Line = 1 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 46, Length = 15, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 37, Length = 15, Line = 1 } }
        };

        /// <summary>
        /// Like Six, except the dialled number is 15 characters and the CPN is at column 3 of the
        /// second row.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeNine = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 0, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 7, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 14, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 54, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 22, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 28, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 42, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 58, Length = 15, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 3, Length = 15, Line = 1 } }
        };

        /// <summary>
        /// Same columns as Three. It is a separate instance so that the reference comparisons in
        /// ParseRecord can map it with CPN-based CLIDs.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeTen = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 6, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 13, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 20, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 60, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 28, Length = 3, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 34, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 48, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 63, Length = 100, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 43, Length = 15, Line = 1 } }
        };

        /// <summary>
        /// Single row where InternalCall overlaps the trunk group columns and StationNumber2 reuses
        /// the trunk number columns. An internal call's second station is read where an external
        /// call's trunk number would be.
        /// </summary>
        private static readonly Dictionary<FieldName, FieldInfo> RecTypeEleven = new Dictionary<FieldName, FieldInfo>
        {
            { FieldName.Date, new FieldInfo { Position = 0, Length = 5, Line = 0 } },
            { FieldName.Time, new FieldInfo { Position = 7, Length = 5, Line = 0 } },
            { FieldName.CallDuration, new FieldInfo { Position = 13, Length = 6, Line = 0 } },
            { FieldName.CallDirection, new FieldInfo { Position = 42, Length = 1, Line = 0 } },
            { FieldName.TrunkGroup, new FieldInfo { Position = 21, Length = 4, Line = 0 } },
            { FieldName.TrunkNumber, new FieldInfo { Position = 28, Length = 4, Line = 0 } },
            { FieldName.StationNumber, new FieldInfo { Position = 35, Length = 4, Line = 0 } },
            { FieldName.Dialnumber1, new FieldInfo { Position = 46, Length = 35, Line = 0 } },
            { FieldName.CPN, new FieldInfo { Position = 116, Length = 15, Line = 0 } },
            { FieldName.InternalCall, new FieldInfo { Position = 21, Length = 3, Line = 0 } },
            { FieldName.StationNumber2, new FieldInfo { Position = 28, Length = 4, Line = 0 } }
        };

        /// <summary>
        /// Keys for the layout tables. Each layout contains only the fields it supports, so
        /// optional fields are read with TryGetValue.
        /// </summary>
        private enum FieldName
        {
            Date = DATE,
            Time = TIME,
            TrunkGroup = TRUNK_GROUP,
            TrunkNumber = TRUNK_NUMBER,
            StationNumber = STATION_NUMBER,
            /// <summary>
            /// Inside an enum declaration, the bare name CLID would refer to this member itself.
            /// The class name is needed to reach the constant; CPN below is qualified for the same
            /// reason.
            /// </summary>
            CLID = ParserFlexicom.CLID,
            Dialnumber1 = DIALNUMBER1,
            Dialnumber2 = DIALNUMBER2,
            CallDuration = CALL_DURATION,
            CallDirection = CALL_DIRECTION,
            CPN = ParserFlexicom.CPN,
            InternalCall = INTERNAL_CALL,
            StationNumber2 = STATION_NUMBER_2
        }

        /// <summary>
        /// Location of one field: row index within the record, start column and width. A value
        /// type, so copies taken from the tables cannot change them.
        /// </summary>
        private struct FieldInfo
        {
            public int Position { get; set; }
            public int Length { get; set; }
            public int Line { get; set; }

            /// <summary>
            /// A Length of exactly 100 means "from Position to the end of the row" rather than a
            /// real width. Results are always trimmed.
            /// </summary>
            public string GetStringValue(List<string> record)
            {
                if (Length == 100)
                    return record[Line].Substring(Position).Trim();
                return record[Line].Substring(Position, Length).Trim();
            }
            /// <summary>
            /// Reads the raw, untrimmed columns. int.TryParse accepts surrounding spaces, and any
            /// non-numeric text yields 0.
            /// </summary>
            public int GetInt32Value(List<string> record)
            {
                int n = 0;
                int.TryParse(record[Line].Substring(Position, Length), out n);
                return n;
            }
            /// <summary>
            /// Throws FormatException unless the trimmed text is exactly "MM/dd". The year is
            /// filled in by ParseExact.
            /// </summary>
            public DateTime GetDateTimeValue(List<string> record)
            {
                string strInput = GetStringValue(record);
                return DateTime.ParseExact(strInput, "MM/dd", CultureInfo.InvariantCulture);
            }
            /// <summary>
            /// Accepts "h:mm:ss" or a plain digit run. int.Parse throws on empty or non-numeric
            /// text, and the value must fit six digits after padding.
            /// </summary>
            public TimeSpan GetTimeSpanCallDurationValue(List<string> record)
            {
                string strVal = GetStringValue(record).Replace(":", "");
                string strInput = String.Format("{0:000000}", int.Parse(strVal));
                return DateTime.ParseExact(strInput, "hhmmss", CultureInfo.InvariantCulture, DateTimeStyles.None).TimeOfDay;
            }
            /// <summary>
            /// A time such as "13:45" becomes 13 h 45 min. Text that fails to parse gives
            /// TimeSpan.Zero rather than an exception.
            /// </summary>
            public TimeSpan GetTimeSpanValue(List<string> record)
            {
                TimeSpan ts = new TimeSpan();
                TimeSpan.TryParse(record[Line].Substring(Position, Length).Trim(), out ts);
                return ts;
            }
        }
        #endregion
    }
}
