/*
 * Parses NEC PBX call records that arrive as raw byte blocks. ParseBlock adds each block to
 * _internalBuffer, picks one of three record formats from the first block that shows a marker,
 * then splits the buffer into rows and passes each complete row to that format's row parser; the
 * trailing piece, which may be incomplete, stays in the buffer for the next block. SV9100 rows use
 * fixed columns and take their year, and sometimes their whole date, from a static date set by
 * earlier date-header rows. SV8100 rows are split into words that are classified by pattern, and
 * NEAX 2400 records are fixed-column text framed by STX/ETX characters. The row parsers share
 * UpdateCallType and UpdateCallParties. OnEquipmentChanged must run before ParseBlock because it
 * creates the buffer.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Parser;
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using QuataRo.Tariscope;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Shared.Logger.Core;

public class ParserNec : ParserBase
{

    private const string PBX_NAME = "NEC NEAX/UNIVERGE";

    /// <summary>
    /// Starts as Unknown, the enum's first member. It is set only while still Unknown, so once a
    /// format is detected it stays for all later blocks.
    /// </summary>
    private CdrFormat _format;

    /// <summary>
    /// Holds text that has not yet been split into complete rows; after each parse pass only the
    /// last split piece is kept.
    /// </summary>
    private StringBuilder _internalBuffer;

    // Holds a reference to the date format, for SV8100 records.
    private DateConfiguration _cdrFormat;

    /// <summary>
    /// Static, so every instance shares it. It starts at the time the type is initialised. SV9100
    /// date-header rows replace it, and later SV9100 rows take their year from it, and also their
    /// month and day when the row has no date.
    /// </summary>
    private static DateTime Calldate = DateTime.Now;

    public ParserNec()
    {
    }

    public ParserNec(string connectionString) : base(connectionString)
    {
    }

    public ParserNec(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter)
    {
    }

    /// <summary>
    /// Answers only "EQUIPMENT" and "PREFERREDSOURCE" here and passes every other command to the
    /// base class.
    /// </summary>
    public override object CustomCommand(string[] parameters)
    {
        switch (parameters[0])
        {
            case "EQUIPMENT":
                return "NEC Univerge SV9100, SV8100, SV8300, NEAX 2400";
            case "PREFERREDSOURCE":
                return "Serial port";
            default:
                return base.CustomCommand(parameters);
        }
    }

    /// <summary>
    /// Reports three features as supported and leaves every other feature to the base class.
    /// </summary>
    public override bool IsSupported(PbxParserFeature featureType)
    {
        switch (featureType)
        {
            case PbxParserFeature.CallListIntegration:
            case PbxParserFeature.EmbeddedCallLists:
            case PbxParserFeature.TranslationRules:
                return true;

            default:
                return base.IsSupported(featureType);
        }
    }

    public override string PBXName => PBX_NAME;

    protected override void OnEquipmentChanged()
    {
        this._internalBuffer = new StringBuilder();
        // Only the SV8100 path reads this format; the default puts the day before the month.
        this._cdrFormat = ReadCdrFormat<DateConfiguration>(new DateConfiguration
        {
            DateFormat = "dd/MM/yyyy",
        });
    }

    /// <summary>
    /// The tests run in order. An STX character anywhere wins, then a newline together with " EXT "
    /// means SV8100, then any newline means SV9100. For example a block "ICM EXT 201 ...\n" is
    /// SV8100, and a block with no newline and no STX stays Unknown.
    /// </summary>
    private static CdrFormat DetectRecordFormat(string rawData)
    {
        // 2400 CDRs start with a start of text character.  That should be somewhere in the raw data block.
        if (rawData.Contains('\u0002'))
        {
            return CdrFormat.ExtendedNEAX2400;
        }

        // SV8100 CDRs use EXT and new lines, and are CRLF (but NL is okay, parser converts it).
        if (rawData.Contains('\n') && rawData.Contains(" EXT "))
        {
            return CdrFormat.SV8100;
        }

        // SV9100 CDRs do *not* have an EXT segment and use CR or CRLF (any CR is converted, below), but don't use C0 control characters.
        if (rawData.Contains('\n'))
        {
            return CdrFormat.SV9100;
        }

        return CdrFormat.Unknown;
    }

    public override void ParseBlock(byte[] rawData)
    {
        // Bytes are decoded with Encoding.Default before they are added to the buffer.
        var rowStr = Encoding.Default.GetString(rawData);

        _internalBuffer.Append(rowStr);

        // Detection looks only at the newest block, not at the whole buffer.
        if (_format == CdrFormat.Unknown)
        {
            _format = DetectRecordFormat(rowStr);
        }

        // The early returns below leave the buffer as it is, so its text waits for the next block
        // instead of being cut.
        string[] rows = new string[] { };
        try
        {
            switch (_format)
            {
                case CdrFormat.Unknown:
                    // If unknown, hopefully it will resolve with the next block.
                    return;
                case CdrFormat.SV9100:
                    {
                        // A CR becomes a space rather than being removed, so fixed column
                        // positions stay the same. The last split element is either an incomplete
                        // row or an empty string after a final LF, so the loop stops before it.
                        rows = _internalBuffer.ToString().Replace('\r', ' ').Split('\n');
                        for (var i = 0; i < rows.Length - 1; i++)
                        {
                            ParseRowSV9100(rows[i]);
                        }
                        break;
                    }

                case CdrFormat.SV8100:
                    {
                        // Parse the buffer completely until it is fully passed.
                        if (!rowStr.Contains('\n'))
                        {
                            // Missing header?  Something is not right, wait until the next block.
                            return;
                        }

                        rows = _internalBuffer.ToString().Replace('\r', ' ').Split('\n');
                        for (var i = 0; i < rows.Length - 1; i++)
                        {
                            // Each row is caught on its own, so one bad row is logged and the rest
                            // of the block still gets parsed.
                            try
                            {
                                ParseRowSV8100(rows[i]);
                            }
                            catch (Exception ex)
                            {
                                Logger.Error("An error occured: ", ex);
                            }
                        }
                        break;
                    }

                case CdrFormat.ExtendedNEAX2400:
                    {
                        // Parse the buffer completely until it is fully passed.
                        if (!rowStr.Contains('\u0003'))
                        {
                            // Missing header?  Something is not right, wait until the next block.
                            return;
                        }

                        rows = _internalBuffer.ToString().Replace("\u0002", "").Replace("0!", "")
                            .Replace("\r", "").Replace("\n", "").Split('\u0003');
                        for (var i = 0; i < rows.Length - 1; i++)
                        {
                            try
                            {
                                ParseRowExtendedNEAX2400(rows[i]);
                            }
                            catch (Exception ex)
                            {
                                Logger.Error("An error occured: ", ex);
                            }
                        }
                        break;
                    }

                default:
                    return;
            }
        }
        catch (Exception ex)
        {
            // Errors outside the per-row handlers are logged only at Debug level, and the buffer
            // is still trimmed afterwards.
            Logger.Debug(ex.ToString());
        }

        // For example, a buffer "r1\nr2\nr3" parses r1 and r2 and keeps only "r3" for the next
        // block.
        _internalBuffer.Length = 0;
        _internalBuffer.Append(rows.Last());
    }

    /// <summary>
    /// Reads fixed columns: the record type letter at 1, the trunk at 2-7, the station at 11-16,
    /// the start and end as MMddHHmmss at 17-26 and 27-36, the project code at 37-46, the dialled
    /// number at 59-90, the auth code at 103-112 and the year at 113-114. Rows shorter than 115
    /// characters make Substring throw, and ParseBlock logs that.
    /// </summary>
    private void ParseRowExtendedNEAX2400(string row)
    {
        if (row.IsNullOrWhitespace())
        {
            return;
        }

        CallItem newCall = DatabaseWriter.CreateCall();

        // The two-digit year at column 113 is taken as 20xx. When it is blank, the current year is
        // used, or the previous one for a month still ahead.
        var year = row.Substring(113, 2).IsNullOrWhitespace() ? DateTime.Now.Year - (int.Parse(row.Substring(17, 2)) > DateTime.Now.Month ? 1 : 0) : int.Parse(row.Substring(113, 2)) + 2000;
        var startTime = new DateTime(
            year,
            int.Parse(row.Substring(17, 2)), // Month
            int.Parse(row.Substring(19, 2)), // Day
            int.Parse(row.Substring(21, 2)), // Hour
            int.Parse(row.Substring(23, 2)), // Minute
            int.Parse(row.Substring(25, 2))  // Seconds
        );
        // The end time uses the same year as the start time.
        var endTime = new DateTime(
            year,
            int.Parse(row.Substring(27, 2)), // Month
            int.Parse(row.Substring(29, 2)), // Day
            int.Parse(row.Substring(31, 2)), // Hour
            int.Parse(row.Substring(33, 2)), // Minute
            int.Parse(row.Substring(35, 2))  // Seconds
        );

        newCall.CallDateTime = startTime;
        // Whole seconds between the start and end stamps; for example 0930120000 to 0930120145
        // gives 105.
        newCall.CallDurationSeconds = (int)(endTime - startTime).TotalSeconds;

        switch (row.Substring(1, 1).ToUpper())
        {
            case "H":
                newCall.CallDirection = CallDirection.Outgoing;
                newCall.Originator = row.Substring(11, 6).Trim();
                // The trunk number is parsed from columns 2-7 and formatted as a trunk leg, so a
                // non-numeric trunk makes int.Parse throw.
                newCall.Terminator = ParserCommon.FormatTrunkLeg(int.Parse(row.Substring(2, 6).Trim()));
                newCall.Dialnumber = row.Substring(59, 32).Trim();
                newCall.ProjectCode = row.Substring(37, 10).Trim();
                break;

            case "I":
                newCall.CallDirection = CallDirection.Incoming;
                newCall.Originator = ParserCommon.FormatTrunkLeg(int.Parse(row.Substring(2, 6).Trim()));
                newCall.Terminator = row.Substring(11, 6).Trim();
                newCall.ProjectCode = row.Substring(37, 10).Trim();
                break;

            case "J":
                newCall.CallDirection = CallDirection.Internal;
                newCall.Originator = row.Substring(11, 6).Trim();
                // For internal calls the called station is read from column 61, inside the area
                // the H rows use for the dialled number.
                newCall.Terminator = row.Substring(61, 6).Trim();
                break;
        }

        newCall.AuthCode = row.Substring(103, 10).Trim();

        DatabaseWriter.Save(newCall);
    }

    /// <summary>
    /// Handles three kinds of SV9100 row: a date header, which updates Calldate and ends the
    /// method; a "CLASS" row, which is skipped; and a call row, which is saved. A CallItem is
    /// created on every call but is saved only on the full path. Parse errors and save errors are
    /// logged separately and never thrown.
    /// </summary>
    private void ParseRowSV9100(string row)
    {
        CallItem newCall = DatabaseWriter.CreateCall();
        try
        {
            // This also applies to date-header rows, so a date line shorter than 42 characters
            // never reaches the date check below.
            if (row.IsNullOrWhitespace() || row.Length < 42)
            {
                return;
            }

            var trimmedRow = row.Trim();
            var dateParse = "";
            var dateParseMonth = "";
            var dateParseDay = "";

            // A '/' at position 2 of the trimmed row marks a date header, so "25/12/2024..." sets
            // Calldate to 25 December 2024.
            if (trimmedRow.Substring(2, 1) == "/")
            {
                dateParse = trimmedRow.Substring(6, 4);
                dateParseMonth = trimmedRow.Substring(3, 2);
                dateParseDay = trimmedRow.Substring(0, 2);
                Calldate = new System.DateTime(Convert.ToInt16(dateParse), Convert.ToInt16(dateParseMonth), Convert.ToInt16(dateParseDay));
                return;
            }
            else if (row.Substring(0, 5) == "CLASS")
            {
                return;
            }

            // A '/' at column 17 means the row has its own day at 15-16 and month at 18-19, with
            // the year taken from Calldate. Without it, the whole date comes from Calldate.
            if (row.Substring(17, 1) == "/")
            {
                dateParseDay = row.Substring(15, 2);
                dateParseMonth = row.Substring(18, 2);
                dateParse = Calldate.Year.ToString();

            }
            else
            {
                dateParse = Calldate.Year.ToString();
                dateParseMonth = Calldate.Month.ToString();
                dateParseDay = Calldate.Day.ToString();
            }

            // The first two characters of the untrimmed row are stored as the project code.
            newCall.ProjectCode = row.Substring(0, 2);

            var callType = row.Substring(3, 4).Trim();
            // The record type sits at columns 3-6. Unknown types end the method without saving,
            // and UpdateCallType logs them.
            if (!UpdateCallType(newCall, callType)) // O, OA, OP, OT, I, IA, IV, IP
            {
                return;
            }

            var timeHour = row.Substring(9, 2);
            var timeMinute = row.Substring(12, 2);
            var dateParseCombine = string.Empty;

            // Month and day taken from Calldate are not zero-padded, so year 2024, month 3, day 7
            // at 14:05 gives "2024-3-7 14:05:00.000". The seconds are always zero.
            dateParseCombine = dateParse + "-" + dateParseMonth + "-" + dateParseDay + " " + timeHour + ":" + timeMinute + ":00.000";

            newCall.CallDateTime =
                DateTime.Parse(dateParseCombine, CultureInfo.InvariantCulture);

            switch (newCall.CallDirection)
            {
                case CallDirection.Outgoing:
                    if (row.Length < 56)
                    {
                        return; // Not a valid record.
                    }

                    newCall.Originator = row.Substring(35, 9).Trim(); // Voice Terminal Logical Port Address (set by voice terminal setup commands)

                    if (newCall.Originator == "")
                    {
                        // Voice Terminal Logical Port Address is not populated; don't insert something incorrect.
                        return;
                    }

                    // Looks up the newest call whose CLID ends with this station's digits; 0 means
                    // none was found and leaves ParentCallID as it was.
                    long subParentCallId = GetParentID(newCall.Originator, base.ConnectionString);
                    if (subParentCallId != 0)
                    {
                        newCall.ParentCallID = subParentCallId;
                    }

                    // Up to 15 characters from column 46, shortened to fit the row.
                    newCall.Dialnumber = row.Substring(46, Math.Min(15, row.Length - 46)).Trim();

                    // When the row carries a date, the trunk moves from columns 15-17 to 21-23;
                    // "L000" is put in front, so "012" becomes "L000012".
                    if (row.Substring(17, 1) == "/")
                    {
                        newCall.Terminator = "L000" + row.Substring(21, 3);
                    }
                    else
                    {
                        newCall.Terminator = "L000" + row.Substring(15, 3);
                    }

                    // Duration is hh:mm:ss at columns 26, 29 and 32, so "01:02:03" gives 3723
                    // seconds.
                    newCall.CallDurationSeconds = Convert.ToInt16(row.Substring(26, 2)) * 3600 +
                                                  Convert.ToInt16(row.Substring(29, 2)) * 60 +
                                                  Convert.ToInt16(row.Substring(32, 2));
                    break;

                case CallDirection.Incoming:
                    // "NO ANSWER" at column 70 marks an unanswered call with zero duration;
                    // otherwise the duration is read the same way as for outgoing calls.
                    if (row.Length > 70 && row.Substring(70, Math.Min(10, row.Length - 70)).Trim() == "NO ANSWER")
                    {
                        newCall.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted;
                        newCall.CallDurationSeconds = 0;
                    }
                    else
                    {
                        newCall.CallDurationSeconds = Convert.ToInt16(row.Substring(26, 2)) * 3600 +
                                                      Convert.ToInt16(row.Substring(29, 2)) * 60 +
                                                      Convert.ToInt16(row.Substring(32, 2));
                    }

                    // Ring time is m:ss at columns 63 and 65-66, so "1:05" gives 65 seconds.
                    newCall.RingTimeSeconds = Convert.ToInt16(row.Substring(63, 1)) * 60 +
                                              Convert.ToInt16(row.Substring(65, 2));

                    newCall.Terminator = row.Substring(35, 6).Trim();

                    if (row.Substring(17, 1) == "/")
                    {
                        newCall.Originator = "L000" + row.Substring(21, 3);
                    }
                    else
                    {
                        newCall.Originator = "L000" + row.Substring(15, 3);
                    }

                    // This slice is not shortened to fit the row, so an incoming row under 61
                    // characters throws here and the row is logged and dropped.
                    newCall.CLID = row.Substring(46, 15).Trim();

                    // An answered incoming call with no caller ID gets "0000000" instead of an
                    // empty CLID.
                    if (newCall.CallDurationSeconds > 0 && newCall.CLID == "")
                    {
                        newCall.CLID = "0000000";
                    }


                    if (callType == "PTRS")
                    {
                        //UPDATE PARENT ID
                        newCall.ParentCallID = GetParentID(newCall.RingTimeSeconds, newCall.Originator, base.ConnectionString);
                    }

                    break;

                case CallDirection.Internal:
                    // Internal rows need at least 48 characters, and the called extension is
                    // stored as both the terminator and the dialled number.
                    if (row.Length < 48)
                    {
                        return; // Not a valid record.
                    }

                    newCall.Originator = row.Substring(35, 6).Trim();
                    newCall.Terminator = row.Substring(46, Math.Min(15, row.Length - 46)).Trim();
                    newCall.Dialnumber = row.Substring(46, Math.Min(15, row.Length - 46)).Trim();
                    newCall.CallDurationSeconds = Convert.ToInt16(row.Substring(26, 2)) * 3600 +
                                                  Convert.ToInt16(row.Substring(29, 2)) * 60 +
                                                  Convert.ToInt16(row.Substring(32, 2));
                    break;
            }

        }
        catch (Exception exe)
        {
            // Any parse error drops the row after it is logged, so no partial call is saved.
            Logger.Error("An error occured: ", exe);
            return;
        }

        try
        {
            DatabaseWriter.Save(newCall);
        }
        catch (Exception exe)
        {
            Logger.Error("An error occured: ", exe);
        }
    }

    /// <summary>
    /// Returns the ParentCallId of the newest viCalls row (highest ID) with the given ring time and
    /// originator, or 0 when no row matches. The values go in as query parameters.
    /// </summary>
    private long GetParentID(int ringTime, string lineNumber, string connectionString)
    {
        long retVal = 0;
        using (var sqlConn = new SqlConnection(connectionString))
        {
            sqlConn.Open();

            var command = sqlConn.NewQuery("SELECT Top(1) ParentCallId FROM viCalls WHERE RingTimeSeconds = @ringTime AND Originator = @lineNumber ORDER BY ID DESC");
            command.Parameters.AddWithValue("@ringTime", Convert.ToInt16(ringTime).ToString());
            command.Parameters.AddWithValue("@lineNumber", lineNumber);

            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    retVal = reader.GetInt64(0);
                }
            }
        }

        return retVal;
    }

    /// <summary>
    /// Matches rows whose CLID ends with the station text; for station "201", a CLID "5550201"
    /// matches because its last three characters are "201". Returns 0 when no row matches.
    /// </summary>
    private long GetParentID(string station, string connectionString)
    {
        long retVal = 0;
        using (var sqlConn = new SqlConnection(connectionString))
        {
            sqlConn.Open();

            var command = sqlConn.NewQuery("SELECT Top(1) ParentCallID FROM viCalls WHERE SUBSTRING(CLID, LEN(CLID) + 1 - LEN(@station), LEN(@station)) = @station ORDER BY ID DESC");
            command.Parameters.AddWithValue("@station", station);

            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    retVal = reader.GetInt64(0);
                }
            }
        }

        return retVal;
    }

    /// <summary>
    /// SV8100 rows are split into words that are classified by their shape instead of by fixed
    /// columns. Rows that are blank, shorter than 42 characters, or of an unknown type are skipped
    /// without a record.
    /// </summary>
    private void ParseRowSV8100(string row)
    {
        if (row.IsNullOrWhitespace())
        {
            return;
        }

        if (row.Length < 42)
        {
            // Not a valid record.
            return;
        }

        // Substring(3) drops the first three characters, so the record type then starts at
        // position 0.
        if (row.IsLike("## *"))
        {
            // The date can mean that the record has two lines of ##s on the front.  We're not certain of what the two ##s mean.
            row = row.Substring(3);
        }

        var newCall = DatabaseWriter.CreateCall();
        // The date and time start as now; a time word replaces only the time of day, and a date
        // word replaces only the date.
        newCall.CallDateTime = System.DateTime.Now;

        // Parse the record type.
        var callType = row.Substring(0, 4).Trim().ToUpper();
        if (!UpdateCallType(newCall, callType))
        {
            return;
        }

        // Note: a fixed format here isn't great for EXT and ICM record types.
        // SV8100 uses a fixed with record format, but we want to try and work dynamically with whatever information is available.
        var words = row.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        var recordTrunk = string.Empty;
        var recordDN = string.Empty;
        var recordDialNumber = string.Empty;
        int i = 0;
        // The checks run in order, so the first numeric word of up to three characters becomes the
        // trunk. Later numeric words of up to seven characters become the extension if none is set
        // yet, and the next numeric word becomes the dialled number.
        foreach (var word in words.Where(word => word.IsNotEmpty()))
        {
            if (word.IsLike("##:##")) // Time of event
            {
                newCall.CallDateTime = newCall.CallDateTime.Date + TimeSpan.Parse(word);
            }
            else if (word.IsNumeric() && recordTrunk.IsNullOrEmpty() && word.Length <= 3)
            {
                // TRK or NUM
                recordTrunk = word.Trim();
            }
            else if (word.IsLike("##:##:##")) // CallTime
            {
                newCall.CallDurationSeconds = Convert.ToInt32(TimeSpan.Parse(word).TotalSeconds);
            }
            else if (word.IsLike("##/##"))
            {
                // Date - Day / Month - Note: this is *not* represented by month first.
                var dateWithoutYear = _cdrFormat.DateFormat.Replace("yy/", string.Empty).Replace("/yy", string.Empty).Replace("yy", string.Empty);
                newCall.CallDateTime = DateTime.ParseExact(word, dateWithoutYear,
                    CultureInfo.InvariantCulture) + newCall.CallDateTime.TimeOfDay;
            }
            else if (word.IsLike("#:##")) // LineTime
            {
                // The "00:" prefix makes m:ss read as minutes and seconds, so "1:05" gives 65
                // seconds.
                newCall.RingTimeSeconds = Convert.ToInt32(TimeSpan.Parse("00:" + word).TotalSeconds);
            }
            else if (word == "EXT")
            {
                // Number (If the next entry is a station number).
                recordDN = words[i + 1];
                words[i + 1] = string.Empty;
            }
            else if (word.IsNumeric() && word.Length <= 7 && recordDN.IsNullOrEmpty()) // Extension
            {
                recordDN = word;
            }
            else if (word.IsNumeric() && recordDialNumber.IsNullOrEmpty())
            {
                recordDialNumber = word;
            }

            i++;
        }

        // "NO ANSWER" anywhere in the row marks the call as unanswered; the duration is left as it
        // was parsed.
        if (row.Contains("NO ANSWER"))
        {
            newCall.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted;
        }

        UpdateCallParties(newCall, recordTrunk, recordDN, recordDialNumber);
        DatabaseWriter.SaveAsync(newCall);
    }

    /// <summary>
    /// Sets the direction from the record type and returns false for any code not listed, after
    /// logging it at Debug level. ALB, BRD and ITRS also mark the call as a transfer.
    /// </summary>
    private static bool UpdateCallType(CallItem newCall, string recordType)
    {
        // Set the call type
        switch (recordType)
        {
            case "POT":
            case "POTA":
            case "IDOT":
            case "IVOT":
                newCall.CallDirection = CallDirection.Outgoing;
                break;

            case "ALB": // Alarm
                newCall.CallDirection = CallDirection.Incoming;
                newCall.RecordType = RecordTypeEnum.Transfer;
                newCall.TerminateReason = EnumTerminateReason.Unknown;
                break;

            case "BRD": // UCD Break
                newCall.CallDirection = CallDirection.Outgoing;
                newCall.RecordType = RecordTypeEnum.Transfer;
                newCall.TerminateReason = EnumTerminateReason.NormalUnspecified;
                break;

            case "ITRS": // Inward Dwell to Outward Dial
                newCall.CallDirection = CallDirection.Outgoing;
                newCall.RecordType = RecordTypeEnum.Transfer;
                break;

            case "PIN":
            case "IDIN":
            case "IVIN":
            case "PTRS":
                newCall.CallDirection = CallDirection.Incoming;
                break;

            case "ICM":
                newCall.CallDirection = CallDirection.Internal;
                break;

            default:
                Logger.Debug(string.Format("Unknown record type: {0}", recordType));
                return false;
        }

        return true;
    }

    /// <summary>
    /// Incoming and outgoing calls convert the trunk text with Convert.ToInt32, so an empty or
    /// non-numeric trunk throws, and the SV8100 loop logs that row.
    /// </summary>
    private static void UpdateCallParties(CallItem ThisCall, string RecTrunk, string RecDN, string RecDialnumber)
    {
        switch (ThisCall.CallDirection)
        {
            case CallDirection.Internal:
                ThisCall.Originator = RecDN;
                ThisCall.Terminator = RecDialnumber;
                break;

            case CallDirection.Incoming:
                ThisCall.Originator = ParserCommon.FormatTrunkLeg(System.Convert.ToInt32(RecTrunk));
                ThisCall.Terminator = RecDN;
                ThisCall.CLID = RecDialnumber;
                break;

            // Covers Outgoing and any other direction that is not Internal or Incoming.
            default:
                ThisCall.Originator = RecDN;
                ThisCall.Terminator = ParserCommon.FormatTrunkLeg(System.Convert.ToInt32(RecTrunk));
                ThisCall.Dialnumber = RecDialnumber;
                break;
        }
    }

    /// <summary>
    /// Unknown comes first so that a new field of this type starts undetected.
    /// </summary>
    private enum CdrFormat
    {
        Unknown,
        SV9100,
        SV8100,
        ExtendedNEAX2400
    }
}
