/*
 * Turns fixed-width SMDR text rows from a phone system into CallItem records and saves them
 * through DatabaseWriter. OnEquipmentChanged must run before any row is parsed, because it loads
 * _config, builds the _fields column map and fills the static prefixes list. ParseRow sends
 * 207-character rows to SMDR207RowsParser, which reads fixed offsets. It handles all other rows
 * itself through GetField and the configured map. Both paths classify the row with
 * DetectCallDirection, fill parties by direction, and then log and save the call. Transfer legs
 * are linked to earlier saved calls by SQL lookups against Calls and viCalls, which set
 * ParentCallID or drop a row as a duplicate.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Tariscope.Parser;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;


namespace QuataRo.Tariscope.Parser.Equipment2
{
    /// <summary>
    /// Overrides CustomCommand, IsSupported, OnEquipmentChanged and ParseRow of ParserTextStream.
    /// ParseRow handles one text row at a time, and the private helpers below serve it.
    /// </summary>
    public class ParserMitelSX2000 : ParserTextStream
    {
        #region Constants

        private const string PBX_NAME = "Mitel MiVoice Business";

        #endregion

        #region Fields
        /// <summary>
        /// Stays null until a SETYEAR command sets it. ParseRow then uses it as the year of every
        /// standard-layout row.
        /// </summary>
        private int? _year;
        /// <summary>
        /// Assigned in OnEquipmentChanged. SMDR207RowsParser reads ExtensionPrefix from it, so that
        /// method needs OnEquipmentChanged to have run.
        /// </summary>
        private MitelParserConfiguration _config;
        /// <summary>
        /// Maps each RecordField to its column. It is null until OnEquipmentChanged, and GetField
        /// and DetectCallDirection index it directly.
        /// </summary>
        private Dictionary<RecordField, SmdrField> _fields;
        /// <summary>
        /// Static, so every instance of this parser shares one list. It is set only when
        /// ExtensionPrefix is non-empty; otherwise it keeps whatever an earlier OnEquipmentChanged
        /// stored, or stays null.
        /// </summary>
        public static string[] prefixes;
        #endregion

        #region Ctor

        public ParserMitelSX2000() { }

        public ParserMitelSX2000(string connectionString) : base(connectionString) { }

        public ParserMitelSX2000(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }

        #endregion

        #region Public Methods
        /// <summary>
        /// The command name is parameters[0]. EQUIPMENT and PREFERREDSOURCE answer at once. SETYEAR
        /// stores parameters[1] as the year and then still passes the same parameters to the base,
        /// as any other command does.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return $"{PBX_NAME}, 3300 ICP, SX-2000"; 
                case "PREFERREDSOURCE":
                    return "TCP";
                case "SETYEAR":
                    _year = Convert.ToInt32(parameters[1]);
                    break;
            }

            return base.CustomCommand(parameters); ;
        }

        /// <summary>
        /// Reports the four listed features as supported here and leaves every other feature to the
        /// base class.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.CallsDurations:
                case PbxParserFeature.CallsRings:
                case PbxParserFeature.PartyOriginatorType:
                case PbxParserFeature.RecordSkip:
                    return true;
            }

            return base.IsSupported(featureType);
        }

        public override string PBXName => PBX_NAME;

        #endregion

        #region Protected Methods

        /// <summary>
        /// Order matters here: the base runs first, then the configuration is read and the column
        /// map is built. The ExtendedTimeToAnswer overrides must come after the map exists.
        /// </summary>
        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();

            _config = ReadCdrFormat<MitelParserConfiguration>(new MitelParserConfiguration());
            ReadNumberingPlan();

            if (_config.ExtensionPrefix.Length > 0)
            {
                // Splits the configured list on commas, drops empty entries and trims each one, so
                // " 9, 8 ,," becomes ["9", "8"].
                prefixes = _config.ExtensionPrefix.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < prefixes.Length; i++)
                {
                    prefixes[i] = prefixes[i].Trim();
                }
            }

            // The extended map widens the party fields from 4 to 7 characters and shifts every
            // later column, so each offset lookup depends on this choice.
            _fields = (_config.ExtendedDigitLength) ? GetSmdrFieldsExtended() : GetSmdrFields();

            // Replaces the attendant and answer-time columns of the chosen map. In the standard
            // layout, (28,1) and (29,3) become (27,1) and (28,4); in the extended layout, (33,1)
            // and (34,3) become (32,1) and (33,4).
            if(_config.ExtendedTimeToAnswer)
            {
                if(_config.ExtendedDigitLength)
                {
                    _fields[RecordField.Attendant] = new SmdrField(32, 1);
                    _fields[RecordField.TimeToAnswer] = new SmdrField(33, 4);
                } else
                {
                    _fields[RecordField.Attendant] = new SmdrField(27, 1);
                    _fields[RecordField.TimeToAnswer] = new SmdrField(28, 4);
                }
            }   
        }

        /// <summary>
        /// Parses one standard-layout row and saves one call, unless the row fails IsValidRow. Rows
        /// of exactly 207 characters take the separate fixed-offset path instead.
        /// </summary>
        protected override void ParseRow(string row)
        {
            if(row.Length == 207)
            {
                SMDR207RowsParser(row);
                return;
            }

            Logger.Debug("Full row:\n", row);

            if (!IsValidRow(row))
            {
                Logger.Debug("Not Valid");
                return;
            }
            else
            {
                Logger.Debug("Valid");
            }

            var call = DatabaseWriter.CreateCall();

            // Only month and day are parsed here; the year set by this parse is replaced on the
            // next line.
            DateTime callDate = DateTime.ParseExact(GetField(row, RecordField.Date), "MM/dd", CultureInfo.InvariantCulture);

            // The row carries only month and day. The year comes from SETYEAR, or from the current
            // year when it is not set, or the previous one for a date still ahead.
            callDate = new DateTime(_year ?? DateTime.Now.Year, callDate.Month, callDate.Day);
            if (_year == null && callDate > DateTime.Today) callDate = callDate.AddYears(-1);

            string startTimeString = GetField(row, RecordField.StartTime);
            // The first five characters are read as a 12-hour clock with no AM/PM marker, so "12"
            // parses as hour 0. For example, "03:15P" gives 15:15, "12:05P" gives 12:05 and
            // "12:05A" gives 00:05.
            TimeSpan startTime = DateTime.ParseExact(startTimeString.Substring(0, 5), "hh:mm", CultureInfo.InvariantCulture).TimeOfDay;

            if (startTimeString.EndsWith("p", StringComparison.InvariantCultureIgnoreCase))
            {
                startTime = startTime.Add(new TimeSpan(12, 0, 0));
            }

            call.CallDateTime = callDate + startTime;
            // A blank duration marks the call NotAnswered and leaves CallDurationSeconds as
            // CreateCall set it. Otherwise "00:02:05", for example, becomes 125 seconds.
            string duration = GetField(row, RecordField.Duration);

            if (!string.IsNullOrWhiteSpace(duration))
            {
                call.CallDurationSeconds = (int)TimeSpan.Parse(duration).TotalSeconds;
            }
            else
            {
                call.RecordType = RecordTypeEnum.NotAnswered;
            }

            // An empty or non-numeric answer-time field leaves timeToAnswer at 0, so the ring time
            // becomes 0 rather than raising an error.
            int.TryParse(GetField(row, RecordField.TimeToAnswer), out int timeToAnswer);
            call.RingTimeSeconds = timeToAnswer;
            call.CallDirection = DetectCallDirection(row);
            long iinIdentifier = 0;
            string valueClid = string.Empty;
            string valueTerminator = string.Empty;
            // Parties are read from the columns of the configured layout; partyWidth is a party
            // field with the space after it (5, or 8 with the extended digit length).
            int dialed = _fields[RecordField.DigitsDialedOnTrunk].Position;
            int partyWidth = _fields[RecordField.CalledParty].Length + 1;
            switch (call.CallDirection)
            {
                case CallDirection.Incoming:
                    // Incoming rows get the fixed originator "L000000", the same value that
                    // internal rows below use as their terminator.
                    call.Originator = "L000000";

                    call.Terminator = GetField(row, RecordField.CalledParty);

                    if (call.Terminator.Length == 0)
                    {
                        string concat = row.Substring(dialed, 25);
                        int indexOf = concat.IndexOf(" ");
                        // Ringing inbound rows carry no called party, so the terminator is taken
                        // as the up to partyWidth characters from the first space of the
                        // 25-character start of the dialed digits. Because the space itself is
                        // included before Trim, a row with no space in that field throws here.
                        call.Terminator = concat.Substring(indexOf, partyWidth).Trim();
                    }
                    // The CLID is the dialed-digits field up to its first space; for example,
                    // "5551234 2001" gives "5551234".
                    call.CLID = row.Substring(dialed, 25);

                    if (call.CLID.Contains(" "))
                    {
                        call.CLID = call.CLID.Substring(0, call.CLID.IndexOf(" "));
                    }

                    // A completion status of "B" marks the call as ended by a busy user.
                    if (GetField(row, RecordField.CallCompletionStatus) == "B")
                    {
                        call.TerminateReason = EnumTerminateReason.UserBusy;
                    }

                    // This ProjectCode can still be overwritten below, by the transfer lookup or
                    // by the Transfer flag.
                    string Transfer = GetField(row, RecordField.ThirdParty);

                    if (Transfer.Length > 0)
                    {
                        call.ProjectCode = "Transfer to " + Transfer;
                    }

                    // When the CLID equals the terminator, the most recent incoming call whose
                    // ProjectCode is "Tranfer to " plus this CLID becomes the parent. Its CLID and
                    // Terminator replace this call's values. With no match, ParentCallID is 0,
                    // CLID is empty and ProjectCode ends with nothing after "from ".
                    if (call.CLID == call.Terminator)
                    {
                        iinIdentifier = GetParentID(call.CLID, "", "", 2, ConnectionString, out valueClid, out valueTerminator); // search for inbound clid and search condition should be direction 2
                        call.ParentCallID = iinIdentifier;
                        call.CLID = valueClid;
                        call.ProjectCode = "Transfer from " + valueTerminator;
                    }
             
                    break;
                case CallDirection.Outgoing:
                    // Outgoing rows take both parties from their columns. If the called party is
                    // blank, it falls back to the first 4 (standard) or 7 (extended) characters of
                    // the dialed digits.
                    call.Originator = GetField(row, RecordField.CallingParty);

                    call.Terminator = GetField(row, RecordField.CalledParty);

                    if (call.Terminator.Length == 0)
                    {
                        call.Terminator = row.Substring(dialed, partyWidth - 1).Trim();
                    }

                    if (GetField(row, RecordField.CallCompletionStatus) == "B")
                    {
                        call.TerminateReason = EnumTerminateReason.UserBusy;
                    }
                    break;

                // Internal rows split the dialed-digits column into an originator and a dial
                // number. Standard example: dialed = 33 and partyWidth = 5, so the originator is
                // row[33..37] and the dial number comes from the 21 characters starting at 38.
                case CallDirection.Internal:
                    call.Terminator = "L000000";
                    string callerID = GetField(row, RecordField.CallingParty);
                    string origAsClid = row.Substring(dialed, partyWidth).Trim();
                    call.Originator = origAsClid;
                    string unformattedDialnumber = row.Substring(dialed + partyWidth, 26 - partyWidth).Trim();
                    // After Trim the text cannot start with a space, so any space found marks the
                    // end of the first token; only that token is kept.
                    if (unformattedDialnumber.IndexOf(" ") >0)
                    {
                        call.Dialnumber = unformattedDialnumber.Substring(0, unformattedDialnumber.IndexOf(" "));
                    }
                    else
                    {
                        call.Dialnumber = unformattedDialnumber;
                    }
                    // When the calling party differs from the originator and the row carries the
                    // transfer flag, the parent is the latest internal call with this originator
                    // and dial number whose ProjectCode names the calling party.
                    if (callerID != origAsClid && GetField(row, RecordField.Transfer) == "X")
                    {
                        iinIdentifier = GetParentID(callerID, origAsClid, call.Dialnumber, 3, ConnectionString, out valueClid, out valueTerminator);
                        call.ParentCallID = iinIdentifier;
                        call.ProjectCode = "Transfer from " + origAsClid;
                    }        
                    break;
            }

            call.DNIS = GetField(row, RecordField.DNIS);

            // The third-party text is taken untrimmed at its full column width. This "Tranfer to "
            // form is the text that GetParentID later matches against.
            if (GetField(row, RecordField.Transfer) == "X")
            {
                call.ProjectCode = "Tranfer to " + row.Substring(_fields[RecordField.ThirdParty].Position, _fields[RecordField.ThirdParty].Length);
            }

            // Logging runs before Save, so the debug dump shows the call as it is about to be
            // written.
            WriteCallItemToLog(call);
            DatabaseWriter.Save(call);
        }
        private long GetParentID(string ext1, string ext2, string ext3, int direction, string connectionString, out string clid, out string terminator)
        {
            long longIdentifier = 0;
            clid = string.Empty;
            terminator = string.Empty;
            string query = string.Empty;
            if (direction == 3)
            {
                query = "SELECT Top(1) ParentCallId, CLID, Terminator FROM viCalls WHERE Originator = @ext2 AND Dialnumber = @ext3 AND ProjectCode = 'Tranfer to ' + @ext1 AND CallDirection = 3 ORDER BY ID DESC";
            }
            if (direction == 2)
            {
                // check to see that the device is receiving a transfer, which only occurs when direction is set to 3
                query = "SELECT Top(1) ParentCallId, CLID, Terminator FROM viCalls WHERE ProjectCode = 'Tranfer to ' + @ext1 AND CallDirection = 2 ORDER BY ID DESC";
            }
            // Each lookup opens and disposes its own connection, separate from the one
            // DatabaseWriter uses.
            using (SqlConnection readerConnection = new SqlConnection(connectionString))
            {
                readerConnection.Open();

                var command = readerConnection.NewQuery(query, 30);
                command.Parameters.AddWithValue("@ext1", ext1 ?? string.Empty);
                command.Parameters.AddWithValue("@ext2", ext2 ?? string.Empty);
                command.Parameters.AddWithValue("@ext3", ext3 ?? string.Empty);

                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        longIdentifier = reader.GetInt64(0);
                        clid = reader.GetString(1);
                        terminator = reader.GetString(2);
                    }
                }
            }
            return longIdentifier;
        }

        /// <summary>
        /// Parses one 207-character extended row at fixed offsets and saves at most one call.
        /// Transfer legs are matched to earlier calls by the identifiers at columns 153 and 164,
        /// and a leg judged a duplicate returns without saving. Any exception in the body is caught
        /// and logged, so a malformed row is dropped rather than stopping the stream.
        /// </summary>
        private void SMDR207RowsParser(string row)
        {
            try
            {
                // A date is expected as "MM/dd" starting at column 1, so column 3 must hold the
                // slash.
                if (row.Substring(3, 1) != "/") // get out of this if the record isn't valid
                {
                    return;
                }
                // Field offsets are month 1-2, day 4-5, hour 7-8, minute 10-11, second 13-14 and
                // the AM/PM flag at 15. For example, "03/14 02:07:33P" gives 14:07:33 on March 14.
                Int16 month = Convert.ToInt16(row.Substring(1, 2));
                Int16 day = Convert.ToInt16(row.Substring(4, 2));
                // The year always comes from the clock here, and SETYEAR has no effect on this
                // layout. A month still ahead belongs to the previous year.
                int year = DateTime.Now.Year - (month > DateTime.Now.Month ? 1 : 0);
                Int16 hours = Convert.ToInt16(row.Substring(7, 2));
                Int16 minutes = Convert.ToInt16(row.Substring(10, 2));
                Int16 seconds = Convert.ToInt16(row.Substring(13, 2));
                // The hour is a 12-hour value that is shifted by the "p" flag below, so hour 12 is
                // taken as 0, as the standard rows' "hh" parse does. An hour over 23 or a bad date
                // throws, and the row is dropped by the catch.
                DateTime CallTime = new DateTime(year, month, day, hours == 12 ? 0 : hours, minutes, seconds);
                if (row.Substring(15, 1).Equals("p", StringComparison.OrdinalIgnoreCase))
                {
                    CallTime = CallTime.AddHours(12);
                }
                CallItem call = DatabaseWriter.CreateCall();
                call.CallDateTime = CallTime;
                // The duration is the eight characters at column 19, such as "00:01:30" for 90
                // seconds. If they are blank, the call is marked NotAnswered.
                string durationValue = row.Substring(19, 8);
                if (!string.IsNullOrWhiteSpace(durationValue))
                {
                    call.CallDurationSeconds = (int)TimeSpan.Parse(durationValue).TotalSeconds;
                }
                else
                {
                    call.RecordType = RecordTypeEnum.NotAnswered;
                }
                call.CallDirection = DetectCallDirection(row);

                long iinIdentifier = 0;
                string valueClid = string.Empty;
                string valueTerminator = string.Empty;
                // These four characters at column 36 hold the ring time. "****" means not
                // answered, blanks mean 0, and digits such as " 12" parse to 12. Any other text
                // throws and the row is dropped by the catch.
                string concat = row.Substring(36, 4);
                int indexOfSpan = 0;
                string ExtraLong = string.Empty;
                string validationField = string.Empty;
                switch (call.CallDirection)
                {
                    case CallDirection.Incoming:
                        // If columns 28-32 hold anything, the originator is "L00" plus the trimmed
                        // four characters at column 29; otherwise it is the fixed "L000000".
                        if (row.Substring(28, 5).Trim().Length > 0)
                        {
                            call.Originator = "L00" + row.Substring(29, 4).Trim();
                        }
                        else
                        {
                            call.Originator = "L000000";
                        }

                        // When the three characters at 113 repeat those at 107, they are skipped
                        // and the CLID is the next 17 characters. Otherwise the CLID is all 20
                        // characters from 113.
                        string concatFirst = row.Substring(107, 3);
                        if (row.Substring(113, 3) == concatFirst)
                        {
                            call.CLID = row.Substring(116, 17).Trim();
                        }
                        else
                        {
                            call.CLID = row.Substring(113, 20).Trim();
                        }

                        call.DNIS = row.Substring(134, 10).Trim();

                        // The two eight-character identifiers are stored as ProjectCode (column
                        // 153) and AuthCode (column 164). GetParentIdSMDR207 searches earlier
                        // calls' AuthCode with searchfield 1 and their ProjectCode with
                        // searchfield 2.
                        validationField = row.Substring(153, 8).Trim();
                        call.ProjectCode = validationField;
                        ExtraLong = row.Substring(164, 8).Trim();
                        call.AuthCode = ExtraLong;
                        switch (concat)
                        {
                            case "****":
                                call.RingTimeSeconds = 0;
                                call.RecordType = RecordTypeEnum.NotAnswered;
                                break;
                            case "    ":
                                call.RingTimeSeconds = 0;
                                break;
                            default:
                                call.RingTimeSeconds = Convert.ToInt32(concat);
                                break;
                        }
                        // ExtraLong now holds the trimmed 25-character party field. The terminator
                        // is the text after its first space; for example, "2001 5551234" gives
                        // indexOfSpan 4 and the terminator "5551234". With no space, the whole
                        // field is used.
                        ExtraLong = row.Substring(41, 25).Trim();
                        indexOfSpan = ExtraLong.IndexOf(" ");
                        if (indexOfSpan > 0)
                        {
                            call.Terminator = row.Substring(41 + indexOfSpan + 1, 25 - indexOfSpan - 1).Trim();
                        }
                        else
                        {
                            call.Terminator = ExtraLong;
                        }
                        // With no AuthCode, the row is matched as a leg whose ProjectCode appears
                        // as an earlier call's AuthCode.
                        if (call.AuthCode.Length == 0)
                        {
                            iinIdentifier = GetParentIdSMDR207(call.ProjectCode, 1, ConnectionString);
                            if (iinIdentifier > 0)
                            {
                                call.OriginatorAux = ExtraLong;
                                // IsSameRecord reads OriginatorAux before the first space, and
                                // a value without a space as the terminator alone.
                                if (IsSameRecord(call, iinIdentifier, ConnectionString))
                                {
                                    // The leg repeats its parent, so nothing is saved.
                                    return;
                                }
                                else
                                {
                                    // When the parent is internal, this leg is rewritten as
                                    // internal: the party-field terminator becomes the originator,
                                    // the CLID becomes the dial number, and both lose any
                                    // configured prefix.
                                    if (GetCallDirectionSMDR207(iinIdentifier) == (int)CallDirection.Internal)
                                    {
                                        call.CallDirection = CallDirection.Internal;
                                        call.Originator = RemovePrefixes(call.Terminator, prefixes);
                                        call.Terminator = "L000000";
                                        call.Dialnumber = RemovePrefixes(call.CLID, prefixes);
                                    }
                                    else
                                    {
                                        long recordIdentifier = 0;
                                        // Any other call already stored with the same ProjectCode
                                        // is either an exact repeat, which drops this row, or a
                                        // separate leg, whose duration is zeroed so it is not
                                        // counted twice.
                                        recordIdentifier = GetRecordIDWithSameCallIdentifier(call.ProjectCode, ConnectionString);
                                        if (recordIdentifier > 0)
                                        {
                                            if (IsSameRecord(call, recordIdentifier, ConnectionString))
                                            {
                                                return;
                                            }
                                            else
                                            {
                                                call.CallDurationSeconds = 0;
                                            }
                                        }
                                    }
                                }
                                call.ParentCallID = iinIdentifier;
                            }
                            else if (call.Terminator != ExtraLong)
                            {
                                // normal record
                                iinIdentifier = GetParentIdSMDR207(call.ProjectCode, 1, ConnectionString);
                                if (iinIdentifier > 0)
                                { // this is the inbound transfer
                                    call.CallDurationSeconds = 0;
                                }
                            }
                            else
                            {
                                // Reached only when the party field held no space; it then tries
                                // this row's AuthCode against earlier calls' ProjectCode.
                                iinIdentifier = GetParentIdSMDR207(call.AuthCode, 2, ConnectionString);
                            }

                            if (iinIdentifier > 0)
                            {
                                call.ParentCallID = iinIdentifier;
                            }
                        }
                        else
                        {
                            // RECEIVING A TRANSFER, BUT HAS AN AUTHCODE
                            iinIdentifier = GetParentIdSMDR207(call.ProjectCode, 1, ConnectionString);
                            if (iinIdentifier == 0)
                            { // if no transfer but transfer to original extension
                                iinIdentifier = GetParentIdSMDR207(call.AuthCode, 2, ConnectionString);
                                if (iinIdentifier > 0)
                                {
                                    call.ParentCallID = iinIdentifier;
                                }
                            }
                            else
                            { // needs to be second part of transfer even if clid exists
                                call.ParentCallID = iinIdentifier;
                                // indexOfSpan is negative only when the party field held no space,
                                // because a trimmed string cannot begin with one.
                                if (indexOfSpan < 0)
                                {
                                    if (call.CLID.Length > 4)
                                    {
                                        // With no space the party field names no originator,
                                        // so the CLID the row carries stays.
                                    }
                                    else
                                    { // external records already have the a clid
                                        // A CLID of four characters or fewer is rewritten as an
                                        // internal call from that CLID, with the party field as
                                        // the dial number.
                                        call.CallDirection = CallDirection.Internal;
                                        call.Originator = call.CLID;
                                        call.Dialnumber = ExtraLong;
                                        call.CLID = "";
                                        call.Terminator = "L000000";
                                    }
                                }
                                else
                                {
                                    // When the party field has a space, the text before it becomes
                                    // the CLID, and the duration is zeroed as a second leg of the
                                    // parent call.
                                    call.CLID = ExtraLong.Substring(0, indexOfSpan).Trim();
                                    call.CallDurationSeconds = 0;
                                }
                            }
                        }

                        // Prefix stripping happens last, after every branch above has set the
                        // terminator and CLID.
                        if (_config.ExtensionPrefix.Length > 0)
                        {
                            call.Terminator = RemovePrefixes(call.Terminator, prefixes);
                            call.CLID = RemovePrefixes(call.CLID, prefixes);
                        }
                        break;
                    case CallDirection.Outgoing:
                        // Outgoing extended rows take the originator from the seven characters at
                        // 28 and the terminator from the seven at 69, both trimmed. The ring time
                        // follows the same rules as incoming rows.
                        call.Originator = row.Substring(28, 7).Trim();

                        call.Terminator = row.Substring(69, 7).Trim();

                        switch (concat)
                        {
                            case "****":
                                call.RingTimeSeconds = 0;
                                call.RecordType = RecordTypeEnum.NotAnswered;
                                break;
                            case "    ":
                                call.RingTimeSeconds = 0;
                                break;
                            default:
                                call.RingTimeSeconds = Convert.ToInt32(concat);
                                break;
                        }
                        break;
                    case CallDirection.Internal:
                        // An "X" at column 69, the same flag that made DetectCallDirection choose
                        // Internal, means the four characters after it name the terminator.
                        if (row.Substring(69, 1) == "X")
                        {
                            call.Terminator = "L00" + row.Substring(70, 4);
                        }
                        else
                        {
                            call.Terminator = "L000000";
                        }

                        // The party field is split at its first space into originator and dial
                        // number. With no space, both keep the values CreateCall gave them.
                        // OriginatorAux keeps the whole field for IsSameRecord.
                        ExtraLong = row.Substring(41, 25).Trim();
                        call.OriginatorAux = ExtraLong;
                        indexOfSpan = ExtraLong.IndexOf(" ");
                        if (indexOfSpan > 0)
                        {
                            call.Originator = ExtraLong.Substring(0, indexOfSpan);
                            call.Dialnumber = row.Substring(41 + indexOfSpan + 1, 25 - indexOfSpan - 1).Trim();
                        }

                        validationField = row.Substring(153, 8).Trim();
                        call.ProjectCode = validationField;
                        ExtraLong = row.Substring(164, 8).Trim();
                        call.AuthCode = ExtraLong;
                        // With no AuthCode, any earlier call sharing this ProjectCode means the
                        // leg has already been recorded, so the row is dropped without saving.
                        if (call.AuthCode.Length == 0)
                        {
                            iinIdentifier = GetParentIdSMDR207(call.ProjectCode, 2, ConnectionString);
                            if (iinIdentifier > 0)
                            {
                                return;
                            }
                        }
                        else
                        { // RECEIVING A TRANSFER, BUT HAS AN AUTHCODE
                            iinIdentifier = GetParentIdSMDR207(call.ProjectCode, 1, ConnectionString);
                            if (iinIdentifier == 0)
                            { // if no transfer but transfer to original extension
                                iinIdentifier = GetParentIdSMDR207(call.AuthCode, 2, ConnectionString);
                                if (iinIdentifier > 0)
                                {
                                    call.CallDurationSeconds = 0;
                                }
                            }
                        }
                        // A parent found above either makes this row a duplicate, which is
                        // dropped, or a linked leg with zero duration.
                        if (iinIdentifier > 0)
                        {
                            if (IsSameRecord(call, iinIdentifier, ConnectionString))
                            {
                                return;

                            }
                            else
                            {
                                call.ParentCallID = iinIdentifier;
                                call.CallDurationSeconds = 0; // we don't need an extra duplicate to account for the duration of the call between inbound and outbound legs
                            }
                        }
                        // Only the originator and dial number lose their prefixes here; a
                        // terminator taken from column 70 keeps its prefix.
                        if (_config.ExtensionPrefix.Length > 0)
                        {
                            call.Originator = RemovePrefixes(call.Originator, prefixes);
                            call.Dialnumber = RemovePrefixes(call.Dialnumber, prefixes);
                        }
                        break;
                }



                WriteCallItemToLog(call);
                DatabaseWriter.Save(call);
            }
            catch (Exception ex)
            {
                // Every parse error in the extended path ends here, after logging the message;
                // nothing is saved for that row.
                Logger.Error("Error parsing SMDR format with Extended Report Level 1 and 2 enabled: {0}", ex.Message);
            }
        }
        /// <summary>
        /// Returns the ParentCallId of the newest row in the Calls table whose AuthCode
        /// (searchfield 1) or ProjectCode (searchfield 2) equals identifier. It returns 0 when no
        /// row matches.
        /// </summary>
        private long GetParentIdSMDR207(string identifier, int searchfield, string connectionString)
        {
            long longIdentifier = 0;
            string query = string.Empty;
            if (searchfield == 1)
            {
                query = "SELECT Top(1) ParentCallId FROM Calls WHERE AuthCode = @identifier ORDER BY ID DESC";
            }
            if (searchfield == 2)
            {
                query = "SELECT Top(1) ParentCallId FROM Calls WHERE ProjectCode = @identifier ORDER BY ID DESC";
            }
            using (SqlConnection readerConnection = new SqlConnection(connectionString))
            {
                readerConnection.Open();

                var command = readerConnection.NewQuery(query, 30);
                command.Parameters.AddWithValue("@identifier", identifier ?? string.Empty);

                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        longIdentifier = reader.GetInt64(0);
                    }
                }
            }
            return longIdentifier;
        }

        /// <summary>
        /// Decides whether call repeats the stored call with ID parentID. It does if the start time
        /// and duration match exactly. For a stored incoming parent, it also does if CLID and
        /// Terminator equal the two halves of OriginatorAux. For a stored internal parent, it does
        /// if Originator and Dialnumber equal those halves.
        /// </summary>
        private bool IsSameRecord(CallItem call, long parentID, string connectionString)
        {
            bool retVal = false;
            DateTime dateTime = DateTime.Now;
            int seconds = 0;
            string OriginatorOrClid = string.Empty;
            string DialnumberOrTerminator = string.Empty;
            string TerminatorOrClid = string.Empty;
            string OriginatorOrDialnumber = string.Empty;
            // OriginatorAux holds "originator terminator" for the leg, or the terminator alone.
            // Its halves are compared with the stored parent's parties.
            int indexOfSpan = call.OriginatorAux.IndexOf(" ");
            byte parentCallDirection = 0;
            // For example, "2001 5551234" splits into "2001" and "5551234". With no space, IndexOf
            // returns -1, so the first half is empty and the second is the whole text.
            string parentOriginator = call.OriginatorAux.Substring(0, Math.Max(indexOfSpan, 0)).Trim();
            string parentTerminator = call.OriginatorAux.Substring(indexOfSpan + 1).Trim();
            // The ID comes from a long, so the literal holds only digits.
            string query = "SELECT Top(1) CallDateTime, CallSeconds, CLID, Terminator, Originator, Dialnumber, CallDirection FROM viCalls WHERE ID = '" + parentID.ToString() + "'";
            using (SqlConnection readerConnection = new SqlConnection(connectionString))
            {
                readerConnection.Open();
                using (SqlDataReader reader = readerConnection.NewQuery(query, 30).ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Column 2 (CLID) goes into OriginatorOrClid, Terminator into
                        // DialnumberOrTerminator, Originator into TerminatorOrClid and Dialnumber
                        // into OriginatorOrDialnumber.
                        dateTime = reader.GetDateTime(0);
                        seconds = reader.GetInt32(1);
                        OriginatorOrClid = reader.GetString(2);
                        DialnumberOrTerminator = reader.GetString(3);
                        TerminatorOrClid = reader.GetString(4);
                        OriginatorOrDialnumber = reader.GetString(5);
                        parentCallDirection = reader.GetByte(6);
                    }
                }
                // When no parent row was read, dateTime keeps DateTime.Now, seconds is 0, the
                // strings stay empty and the direction is 0.
                if (dateTime == call.CallDateTime && seconds == call.CallDurationSeconds)
                {
                    retVal = true;
                }
                else if (parentCallDirection == (int)CallDirection.Incoming)
                { // parent direction 2
                    if (call.CallDirection == CallDirection.Incoming || call.CallDirection == CallDirection.Internal)
                    {
                        if (OriginatorOrClid == parentOriginator && DialnumberOrTerminator == parentTerminator)
                        {
                            retVal = true;
                        }
                    }
                }
                // This check is a separate if rather than else-if, but a true result from the
                // earlier checks is never set back to false.
                if (parentCallDirection == (int)CallDirection.Internal)
                { // parent direction 3
                    if (call.CallDirection == CallDirection.Internal || call.CallDirection == CallDirection.Incoming)
                    {
                        if (TerminatorOrClid == parentOriginator && OriginatorOrDialnumber == parentTerminator)
                        {
                            retVal = true;
                        }
                    }
                }
            }
            return retVal;
        }
        /// <summary>
        /// Returns the stored CallDirection of the call with this ID as an int, or 0 when no such
        /// row exists. SMDR207RowsParser compares the result with CallDirection.Internal.
        /// </summary>
        private int GetCallDirectionSMDR207(long id)
        {
            int value = 0;
            string query = "SELECT top(1) CallDirection FROM viCalls WHERE ID = '" + id.ToString() + "'";
            using (SqlConnection reader = new SqlConnection(ConnectionString))
            {
                reader.Open();
                using (SqlDataReader readerWhat = reader.NewQuery(query, 30).ExecuteReader())
                {
                    while (readerWhat.Read())
                    {
                        value = Convert.ToInt32(readerWhat.GetByte(0));
                    }
                }
            }
            return value;
        }
        /// <summary>
        /// Unlike the ParentCallId lookups, this returns the ID of the newest viCalls row with the
        /// given ProjectCode, or 0 when none exists. That ID is then passed to IsSameRecord.
        /// </summary>
        private long GetRecordIDWithSameCallIdentifier(string callIdentifier, string connectionString)
        {
            long longID = 0;
            string query;
            query = "SELECT Top(1) ID FROM viCalls WHERE ProjectCode = @callIdentifier ORDER BY ID DESC";

            using (SqlConnection readerConnection = new SqlConnection(connectionString))
            {
                readerConnection.Open();

                var command = readerConnection.NewQuery(query, 30);
                command.Parameters.AddWithValue("@callIdentifier", callIdentifier ?? string.Empty);

                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        longID = reader.GetInt64(0);
                    }
                }
            }
            return longID;
        }
        #endregion

        /// <summary>
        /// Strips at most one prefix: the first in list order that the input starts with. With
        /// prefixes ["9", "90"], "9012" becomes "012". A null prefix list returns the input
        /// unchanged.
        /// </summary>
        public static string RemovePrefixes(string input, params string[] prefixes)
        {
            if (prefixes == null)
            {
                return input;
            }

            foreach (string prefix in prefixes)
            {
                if (input.StartsWith(prefix))
                {
                    return input.Substring(prefix.Length);
                }
            }

            return input;
        }

        /// <summary>
        /// Rejects a standard row whose date field fails the exact parse, or whose non-blank
        /// duration either fails TimeSpan.TryParse or exceeds one day. "1.02:00:00", for example,
        /// is 1.08 days and is rejected. A blank duration passes.
        /// </summary>
        private bool IsValidRow(string row)
        {
            if (!DateTime.TryParseExact(GetField(row, RecordField.Date), "mm/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime _))
            {
                return false;
            }
            string duration = GetField(row, RecordField.Duration);
            TimeSpan durationParsed = new TimeSpan();
            if (!string.IsNullOrWhiteSpace(duration) && !TimeSpan.TryParse(duration, out durationParsed))
            {
                return false;
            }

            if (durationParsed.TotalDays > 1)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Maps the one-character completion flag to a direction. Extended rows read it at column
        /// 67, and standard rows at the CallCompletionStatus column. Extended rows return on every
        /// branch before _fields is used.
        /// </summary>
        private CallDirection DetectCallDirection(string row)
        {
            string direction = string.Empty;
            if (row.Length == 207) // If using extended SMDR report
            {
                direction = row.Substring(67, 1);
            }
            else
            {
                direction = row.Substring(_fields[RecordField.CallCompletionStatus].Position, 1);
            }
            // "I" gives Outgoing and "A" gives Internal. "O" and "B" depend on layout and dialed
            // digits, and a blank depends on the called-party column; any other value gives
            // Incoming.
            switch (direction)
            {
                case "I":
                    return CallDirection.Outgoing;
                                        
                case "A": // internal transfer
                    return CallDirection.Internal;
                    
                case "O":
                case "B":
                    if (row.Length == 207)
                    {
                        if (row.Substring(69, 1) == "X")
                        {
                            return CallDirection.Internal;
                        }
                        return CallDirection.Incoming;
                    }
                    // More dialed characters than a party field and its space (five, or eight with
                    // the extended digit length) mean an external number, so the call is inbound.
                    // That many or fewer mean an extension was dialed.
                    if (row.Substring(_fields[RecordField.DigitsDialedOnTrunk].Position, 10).Trim().Length > _fields[RecordField.CalledParty].Length + 1)
                    {
                        return CallDirection.Incoming;
                    }
                    else
                    {
                        return CallDirection.Outgoing;
                    }
                    
                case " ":
                    if (row.Length == 207)
                    {
                        return CallDirection.Incoming;
                    }
                    if (row.Substring(_fields[RecordField.CalledParty].Position, 1) == " ")
                    {
                        // A blank completion flag with no called party is internal when the
                        // attendant and answer-time fields are blank too.
                        if ((GetField(row, RecordField.Attendant) + GetField(row, RecordField.TimeToAnswer)).Length == 0)
                        {
                            return CallDirection.Internal;
                        }
                        else
                        {
                            return CallDirection.Incoming;
                        }
                    }
                    else
                    {
                        return CallDirection.Incoming;
                    }

                default:
                    return CallDirection.Incoming;
            }
        }

        /// <summary>
        /// Builds the multi-line dump only when the logger level is Debug, so other levels skip the
        /// formatting work.
        /// </summary>
        private static void WriteCallItemToLog(CallItem call)
        {
            if (Logger.Instance.Loglevel == LogLevels.Debug)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("PBXID: {0}\n", call.PBXID);
                sb.AppendFormat("RecordType: {0}\n", call.RecordType);
                sb.AppendFormat("CallDirection: {0}\n", call.CallDirection);
                sb.AppendFormat("CallDateTime: {0}\n", call.CallDateTime);
                sb.AppendFormat("CallDurationSeconds: {0}\n", call.CallDurationSeconds);
                sb.AppendFormat("Originator: {0}\n", call.Originator);
                sb.AppendFormat("Terminator: {0}\n", call.Terminator);
                sb.AppendFormat("Dialnumber: {0}\n", call.Dialnumber);
                sb.AppendFormat("CLID: {0}\n", call.CLID);
                sb.AppendFormat("DNIS: {0}\n", call.DNIS);

                Logger.Debug("Resulting CallItem:\n{0}", sb.ToString());
            }
        }

        /// <summary>
        /// Returns the trimmed column text, or an empty string when the row is too short to hold
        /// the whole column, rather than throwing. Every RecordField has an entry in both maps, so
        /// the lookup itself always finds a key.
        /// </summary>
        private string GetField(string row, RecordField fieldType)
        {
            SmdrField fieldInfo = _fields[fieldType];

            if (row.Length >= fieldInfo.Position + fieldInfo.Length)
                return row.Substring(fieldInfo.Position, fieldInfo.Length).Trim();

            return string.Empty;
        }
        /// <summary>
        /// Drops the first character, keeps at most seven digits, and formats them with
        /// ParserCommon.FormatTrunkLeg. Any failure, such as non-digits or an empty party, falls
        /// back to FormatTrunkLeg(0).
        /// </summary>
        private static string CallingPartyToTrunk(string party)
        {
            try
            {
                party = party.Substring(1);

                if (party.Length > 7) party = party.Substring(0, 7);

                return ParserCommon.FormatTrunkLeg(int.Parse(party));
            }
            catch
            {
                return ParserCommon.FormatTrunkLeg(0);
            }
        }

        /// <summary>
        /// Holds the zero-based start and the character length of one fixed-width column. Both are
        /// read-only once it is built.
        /// </summary>
        private class SmdrField
        {
            public SmdrField(int position, int length)
            {
                Position = position;
                Length = length;
            }

            public int Position { get; }

            public int Length { get; }
        }

        /// <summary>
        /// Three one-character constants; nothing in this class reads them.
        /// </summary>
        private static class MitelCallPartyPrefix
        {
            public const string Internal = "I";
            public const string TrunkCO = "T";
            public const string TrunkNonCO = "X";
        }

        #region SMDR field offsets

        /// <summary>
        /// Builds the standard map, such as Duration at 14-21 and CalledParty at 61-64. LongCall
        /// and MeterPulses both point at column 0. A new dictionary is built on each call, so the
        /// overrides in OnEquipmentChanged never leak between equipment changes.
        /// </summary>
        private static Dictionary<RecordField, SmdrField> GetSmdrFields()
        {
            return new Dictionary<RecordField, SmdrField>
            { 
                { RecordField.LongCall, new SmdrField(0, 1) },
                { RecordField.Date, new SmdrField(1, 5) },
                { RecordField.StartTime, new SmdrField(7, 6) },
                { RecordField.Duration, new SmdrField(14, 8) },
                { RecordField.CallingParty, new SmdrField(23, 4) },
                { RecordField.Attendant, new SmdrField(28, 1) },
                { RecordField.TimeToAnswer, new SmdrField(29, 3) },
                { RecordField.DigitsDialedOnTrunk, new SmdrField(33, 26) },
                { RecordField.MeterPulses, new SmdrField(0, 1) },
                { RecordField.CallCompletionStatus, new SmdrField(59, 1) },
                { RecordField.CallFwdFlags, new SmdrField(60, 1) },
                { RecordField.CalledParty, new SmdrField(61, 4) },
                { RecordField.Transfer, new SmdrField(65, 1) },
                { RecordField.ThirdParty, new SmdrField(67, 4) },
                { RecordField.AccountCode, new SmdrField(72, 12) },
                { RecordField.DNIS, new SmdrField(102, 10) },
                { RecordField.CallSequenceIdentifier, new SmdrField(121, 1) },
                { RecordField.AssociatedCallId, new SmdrField(123, 8) }
            };
        }

        /// <summary>
        /// Same fields as the standard map, with CallingParty, CalledParty and ThirdParty widened
        /// to seven characters and later columns shifted. DNIS narrows to seven characters at 113.
        /// </summary>
        private static Dictionary<RecordField, SmdrField> GetSmdrFieldsExtended()
        {
            return new Dictionary<RecordField, SmdrField>
            {
                { RecordField.LongCall, new SmdrField(0, 1) },
                { RecordField.Date, new SmdrField(1, 5) },
                { RecordField.StartTime, new SmdrField(7, 6) },
                { RecordField.Duration, new SmdrField(16, 8) },
                { RecordField.CallingParty, new SmdrField(25, 7) },
                { RecordField.Attendant, new SmdrField(33, 1) },
                { RecordField.TimeToAnswer, new SmdrField(34, 3) },
                { RecordField.DigitsDialedOnTrunk, new SmdrField(38, 26) },
                { RecordField.MeterPulses, new SmdrField(0, 1) },
                { RecordField.CallCompletionStatus, new SmdrField(64, 1) },
                { RecordField.CallFwdFlags, new SmdrField(65, 1) },
                { RecordField.CalledParty, new SmdrField(66, 7) },
                { RecordField.Transfer, new SmdrField(73, 1) },
                { RecordField.ThirdParty, new SmdrField(75, 7) },
                { RecordField.AccountCode, new SmdrField(83, 12) },
                { RecordField.DNIS, new SmdrField(113, 7) },
                { RecordField.CallSequenceIdentifier, new SmdrField(129, 1) },
                { RecordField.AssociatedCallId, new SmdrField(131, 8) }
            };
        }

        /// <summary>
        /// Keys for both column maps. Each of the 18 members has an entry in GetSmdrFields and in
        /// GetSmdrFieldsExtended.
        /// </summary>
        private enum RecordField
        { 
            LongCall,
            Date,
            StartTime,
            Duration,
            CallingParty,
            Attendant,
            TimeToAnswer,
            DigitsDialedOnTrunk,
            MeterPulses,
            CallCompletionStatus,
            CallFwdFlags,
            CalledParty,
            Transfer,
            ThirdParty,
            AccountCode,
            DNIS,
            CallSequenceIdentifier,
            AssociatedCallId
        }

        #endregion
    }
}
