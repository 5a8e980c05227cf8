/*
 * Turns a 3CX call record spread over several lines into saved CallItem records. The lines come in
 * order: a start line with the call's general columns, a line with the number of detail lines,
 * then that many detail lines. ParseRow routes each line by its prefix and the parser's state. The
 * start line fills _startFields and a fresh _call. Each detail line that parses classifies the
 * call as transit, incoming, outgoing or internal and saves _call through ICallsController. Lines
 * must reach one instance in file order, because _call, _startFields, _waitForLine and
 * _detailsCount carry over between calls and IsValidRow reads the same state.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using QuataRo.Shared.Logger;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Парсер 3CX первой версии
    /// </summary>
    public class Parser3cxV12
    {
        /// <summary>
        /// Supplies the exact start-time format, the time-zone switch and the auth code pattern.
        /// </summary>
        private TCXConfiguration _cdrFormat;
        /// <summary>
        /// Number of detail lines announced by the count line. A value above one marks the record
        /// as a transfer in ParseDetectRecordType.
        /// </summary>
        private int _detailsCount = 0;
        /// <summary>
        /// Position state: 0 before any start line; 2 while the count line is awaited; 3 up to
        /// _detailsCount + 2 while detail lines are read; 1 after the last detail line or a zero
        /// count. Example with a count of 2: the count line sets 3, the first detail line moves it
        /// to 4, and the second to 5, which exceeds 4 and resets it to 1.
        /// </summary>
        private int _waitForLine = 0;
        /// <summary>
        /// One record object is reused for the whole call. Each detail line overwrites its parties
        /// and durations and saves it again, so any value a detail line does not reassign carries
        /// over from the start line or the previous detail line.
        /// </summary>
        private CallItem _call;

        /// <summary>
        /// Start-line columns keyed by position. It stays null until the first start line, which
        /// keeps detail lines from being parsed before one.
        /// </summary>
        private Dictionary<CallRowField, string> _startFields;
        /// <summary>
        /// Texts compared with the detail line's status column in ParseDetectRecordType; any other
        /// status counts as a normal clearing.
        /// </summary>
        private const string Status_NotAnswered = "NotAnswered";
        private const string Status_DestBusy = "DestBusy";
        private const string Status_DestNotAvailable = "DestNotAvailable";
        private const string Status_DestUnknown = "DstUnknown";

        /// <summary>
        /// Creates the CallItem objects and persists them. The ID read after Save becomes the
        /// ParentCallID of later saves of the same object.
        /// </summary>
        private readonly ICallsController _databaseWriter;

        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        public Parser3cxV12(
            TCXConfiguration cdrFormat,
            ICallsController databaseWriter)
        {
            _databaseWriter = databaseWriter;
            _cdrFormat = cdrFormat;
        }

        /// <summary>
        /// Разобрать строку
        /// </summary>
        public void ParseRow(string row)
        {
            //Start line (Call), i.e.
            //Call,119942604543,0,30030116142660,8,5601,0,0,testVersion,8.0.0.3160,8,,,0,,Fri Mar 30 2001 15:43:36 GMT,1,
            if (row.StartsWith("Call "))
            {
                // A start line replaces _call and _startFields even when detail lines of the
                // previous call are still expected.
                ParseFirstRow(row);
                return;
            }

            //Second line (CallDetail Row Count), i.e.
            //1 
            if (row.IsNumeric() && _waitForLine == 2)
            {
                // Taken only right after a start line. A numeric line at any other point falls
                // through and, lacking the detail prefix, is ignored.
                ParseDetailsRowCountRow(row);
                return;
            }

            //All Detail lines (CallDetail), i.e.
            //CallDetail, 1,5555,AnsQueue,, VD1, 5555, NotAnswered, Sun Mar 25 2001 10:53:17 GMT, Sun Mar 25 2001 10:53:41 GMT,00:00:00, 3, 1, 0, 0,
            if (row.StartsWith("CallDetail ") && _startFields != null)
            {
                // Detail lines are accepted whenever some start line has been seen, without
                // checking _waitForLine. Lines beyond the announced count are therefore still
                // parsed against the last start line.
                ParseDetailsRow(row);
                return;
            }
        }

        /// <summary>
        /// Maps each column to CallRowField by position, so the enum's numeric values must follow
        /// the column order. It then reads the start time from column 3, the duration from column
        /// 2, the optional auth code from column 17, the incoming flag from column 13 and DNIS from
        /// column 15. Nothing is saved here. An exception from a short line or a bad format reaches
        /// the caller of ParseRow, with _startFields already replaced.
        /// </summary>
        private void ParseFirstRow(String row)
        {
            if (Logger.Instance.Loglevel == LogLevels.Trace)
            {
                Logger.Debug("Parse first row: {0}", row);
            }

            _call = _databaseWriter.CreateCall();
            _call.CallDateTime = DateTime.Now;

            string[] fields = row.CsvSplit();

            _startFields = new Dictionary<CallRowField, string>();

            for (int i = 0; i < fields.Length; i++)
            {
                _startFields.Add((CallRowField)i, fields[i]);
            }

            // Overwrites the time set above. A start time that does not match
            // _cdrFormat.DateFormat throws, and _waitForLine then stays unchanged.
            _call.CallDateTime = DateTime.ParseExact(fields[3], _cdrFormat.DateFormat, System.Globalization.CultureInfo.InvariantCulture);
            if (_cdrFormat.CorrectTimeZone)
            {
                // ToLocalTime treats an Unspecified time as UTC, so the parsed time is shifted by
                // the local offset.
                _call.CallDateTime = _call.CallDateTime.ToLocalTime();
            }

            if (!fields[2].IsNullOrWhitespace())
            {
                // Text such as 00:01:30 gives 90 seconds. A detail line's own duration column may
                // overwrite this later.
                _call.CallDurationSeconds = Convert.ToInt32(TimeSpan.Parse(fields[2]).TotalSeconds);
            }

            // Dialnumber has not been set from the detail rows yet at this point, so the length
            // check runs against the auth code column itself.
            if (_cdrFormat.AuthCodePattern.IsNotEmpty() && fields[17].IsLike(_cdrFormat.AuthCodePattern + "*") && _cdrFormat.AuthCodePattern.Length < fields[17].Length)
            {
                // With a pattern of length 3 and column text 5551234, AuthCode becomes 555 and
                // Dialnumber becomes 1234. The strict length comparison keeps a column that holds
                // only the pattern from producing an empty number.
                _call.AuthCode = fields[17].Substring(0, _cdrFormat.AuthCodePattern.Length);
                _call.Dialnumber = fields[17].Substring(_cdrFormat.AuthCodePattern.Length);
            }
            else
            {
                _call.AuthCode = string.Empty;
            }

            // Only the text 1 marks the call incoming; any other value keeps the direction
            // CreateCall gave it.
            if (fields[13] == "1")
            {
                _call.CallDirection = CallDirection.Incoming;
            }

            _call.DNIS = fields[15];

            // Moves to awaiting the count line, the only state in which ParseRow and IsValidRow
            // take a numeric line.
            _waitForLine = 2;
        }

        /// <summary>
        /// A zero count ends the call at once (state 1) with no record saved. Any other count waits
        /// for detail lines (state 3).
        /// </summary>
        private void ParseDetailsRowCountRow(String row)
        {
            _detailsCount = 0;
            _detailsCount = Convert.ToInt32(row);

            if (_detailsCount == 0)
            {
                _waitForLine = 1;
                return;
            }

            _waitForLine = 3;
        }

        /// <summary>
        /// Sets RecordType and TerminateReason from one detail line, with later steps overriding
        /// earlier ones. Regular is the default, Transfer applies when more than one detail line
        /// was announced, and each of the four failure statuses replaces both with NotAnswered, so
        /// a multi-leg call with a busy leg is stored as NotAnswered. This must run before
        /// ParseRecordDuration, which reads RecordType.
        /// </summary>
        private static void ParseDetectRecordType(CallItem ThisCall, Dictionary<CallRowField, string> StartFields, Dictionary<DetailsRowField, string> DetailsFields, int DetailsCount)
        {
            ThisCall.RecordType = RecordTypeEnum.Regular;

            if (DetailsFields[DetailsRowField.SpecDstType] == "VM")
            {
                ThisCall.RecordType = RecordTypeEnum.Regular;
            }

            if (DetailsCount > 1)
            {
                ThisCall.RecordType = RecordTypeEnum.Transfer;
            }

            switch (DetailsFields[DetailsRowField.Status])
            {
                case Status_NotAnswered:
                    ThisCall.TerminateReason = EnumTerminateReason.NoUserResponding;
                    ThisCall.RecordType = RecordTypeEnum.NotAnswered;
                    break;
                case Status_DestBusy:
                    ThisCall.TerminateReason = EnumTerminateReason.UserBusy;
                    ThisCall.RecordType = RecordTypeEnum.NotAnswered;
                    break;
                case Status_DestNotAvailable:
                    ThisCall.TerminateReason = EnumTerminateReason.Destinationoutoforder;
                    ThisCall.RecordType = RecordTypeEnum.NotAnswered;
                    break;
                case Status_DestUnknown:
                    ThisCall.TerminateReason = EnumTerminateReason.Unknown;
                    ThisCall.RecordType = RecordTypeEnum.NotAnswered;
                    // For an unknown destination both dictionaries are changed in place. The
                    // detail line is flagged as going outside, which steers ParseDetailsRow to the
                    // transit or outgoing branch, and line_no becomes 0, so the trunk leg uses
                    // trunk 0. Because StartFields is the shared _startFields, the line_no change
                    // also holds for later detail lines of the same call.
                    DetailsFields[DetailsRowField.is_tooutside] = true.ToString();
                    StartFields[CallRowField.line_no] = "0";
                    break;
                default:
                    ThisCall.TerminateReason = EnumTerminateReason.NormalCallClearing;
                    break;
            }
        }

        /// <summary>
        /// Any exception, such as a missing column, is swallowed and the line yields no record. The
        /// finally block still advances _waitForLine, so line counting stays in step with the file.
        /// </summary>
        private void ParseDetailsRow(String row)
        {
            try
            {
                if (Logger.Instance.Loglevel == LogLevels.Trace)
                {
                    Logger.Debug("Parse details row: {0}", row);
                }

                #region Fill Feilds

                Dictionary<DetailsRowField, string> detailsFields = new Dictionary<DetailsRowField, string>();
                string[] details = row.CsvSplit();

                for (int i = 0; i < details.Length; i++)
                {
                    // Columns are keyed by position through the DetailsRowField cast. A short line
                    // simply lacks keys, and a later lookup throws into the catch.
                    detailsFields.Add((DetailsRowField)i, details[i]);
                }

                #endregion

                ParseDetectRecordType(_call, _startFields, detailsFields, _detailsCount);

                // The call counts as incoming when the start line flags it as from outside, when
                // the caller ID has at least 8 characters, or when it is Unknown. A four-digit
                // caller with the flag unset goes to the outgoing or internal checks instead.
                bool isFromoutside = _startFields[CallRowField.is_fromoutside] == "1";
                string pCallerID = _startFields[CallRowField.CallerID];

                // Runs after ParseDetectRecordType because it moves the duration into ring time
                // for NotAnswered records.
                ParseRecordDuration(_call, detailsFields);

                if (isFromoutside || pCallerID.Length >= 8 || pCallerID == "Unknown")
                {
                    // входящий

                    if (Convert.ToBoolean(detailsFields[DetailsRowField.is_tooutside]))
                    {
                        // Convert.ToBoolean reads the outside flag, so the column must hold True
                        // or False in any case. Other text such as 1 throws, and the catch drops
                        // the line.
                        ParseTransit(_call, _startFields, detailsFields);
                    }
                    else
                    {
                        ParseIncoming(_call, _startFields, detailsFields);
                    }

                }
                else if (Convert.ToBoolean(detailsFields[DetailsRowField.is_tooutside]) || detailsFields[DetailsRowField.dest_num].StartsWith("*"))
                {
                    // исходящий

                    ParseOutgoing(_call, _startFields, detailsFields);
                }
                else
                {
                    // внутренний

                    ParseInternal(_call, _startFields, detailsFields);
                }

                // For a transit call this saves the second leg; ParseTransit has already saved the
                // first.
                ParseWriteRecord(_call);
            }
            catch (Exception)
            {
                return;
            }
            finally
            {
                // Runs on success and failure alike. With a count of 1, state 3 becomes 4, which
                // is greater than 3, so it resets to 1.
                _waitForLine++;
                if (_waitForLine > _detailsCount + 2)
                {
                    _waitForLine = 1;
                }
            }
        }

        /// <summary>
        /// Writes a call through the PBX as two records on the same object. The first leg, from
        /// trunk line_no to the called party, is saved here. The second, from that party to trunk
        /// dest_dn dialling dest_num, is saved by ParseDetailsRow. The first save sets
        /// ParentCallID, so the second record points to the first. A non-numeric dest_dn throws
        /// after the first leg is already saved.
        /// </summary>
        private void ParseTransit(CallItem callRecord, Dictionary<CallRowField, string> startFields, Dictionary<DetailsRowField, string> fields)
        {
            callRecord.Originator = ParserCommon.FormatTrunkLeg(Convert.ToInt32(startFields[CallRowField.line_no]));
            callRecord.CLID = startFields[CallRowField.CallerID];
            callRecord.Terminator = startFields[CallRowField.to_no];
            callRecord.Dialnumber = string.Empty;
            ParseWriteRecord(_call);

            callRecord.CLID = string.Empty;
            callRecord.Originator = startFields[CallRowField.to_no];
            callRecord.Terminator = ParserCommon.FormatTrunkLeg(Convert.ToInt32(fields[DetailsRowField.dest_dn]));
            callRecord.Dialnumber = fields[DetailsRowField.dest_num];
        }

        private static void ParseIncoming(CallItem callRecord, Dictionary<CallRowField, string> startFields, Dictionary<DetailsRowField, string> fields)
        {
            string lineNo = startFields[CallRowField.line_no];

            if (String.IsNullOrEmpty(lineNo))
            {
                // An empty line_no is read as trunk 0.
                lineNo = "0";
            }

            callRecord.Originator = ParserCommon.FormatTrunkLeg(Convert.ToInt32(lineNo));
            // Falls back to the start line's last dialled number when the detail line names no
            // destination extension.
            callRecord.Terminator = fields[DetailsRowField.dest_dn];
            if (String.IsNullOrEmpty(callRecord.Terminator))
            {
                callRecord.Terminator = startFields[CallRowField.lastDialedNum];
            }

            //DID : LIS_MOCK_Testing(DID) 1001
            if (callRecord.Terminator.Contains(")"))
            {
                // The full DID text becomes DNIS, overriding the start line's DNIS. Terminator is
                // then cut down by SubstringFrom.
                callRecord.DNIS = callRecord.Terminator;
                callRecord.Terminator = callRecord.Terminator.SubstringFrom(")");
            }

            // CLID comes from the last caller ID column, not from CallerID.
            callRecord.CLID = startFields[CallRowField.lastCallerID];

            callRecord.Dialnumber = string.Empty;
        }

        /// <summary>
        /// Originator is the calling extension and Terminator is the trunk from line_no, where
        /// empty means 0. Dialnumber is the detail line's number, falling back to the start line's
        /// last dialled number. This replaces any Dialnumber split off in ParseFirstRow.
        /// </summary>
        private static void ParseOutgoing(CallItem callRecord, Dictionary<CallRowField, string> startFields, Dictionary<DetailsRowField, string> fields)
        {
            string lineNo = startFields[CallRowField.line_no];

            callRecord.Originator = startFields[CallRowField.CallerID];

            if (String.IsNullOrEmpty(lineNo))
            {
                lineNo = "0";
            }

            callRecord.Terminator = ParserCommon.FormatTrunkLeg(Convert.ToInt32(lineNo));
            callRecord.CLID = string.Empty;

            callRecord.Dialnumber = fields[DetailsRowField.dest_num];
            if (String.IsNullOrEmpty(callRecord.Dialnumber))
            {
                callRecord.Dialnumber = startFields[CallRowField.lastDialedNum];
            }
        }

        /// <summary>
        /// Terminator is the last dialled number, unless that is empty or the literal DialCode, in
        /// which case the originally dialled number is used. CLID and Dialnumber are cleared.
        /// </summary>
        private static void ParseInternal(CallItem call, Dictionary<CallRowField, string> startFields, Dictionary<DetailsRowField, string> fields)
        {
            call.Originator = startFields[CallRowField.CallerID];

            string lastDialedNum = startFields[CallRowField.lastDialedNum];
            if (String.IsNullOrEmpty(lastDialedNum) || lastDialedNum == "DialCode")
            {
                lastDialedNum = startFields[CallRowField.DialedNumber];
            }

            call.Terminator = lastDialedNum;
            call.CLID = string.Empty;
            call.Dialnumber = string.Empty;
        }

        /// <summary>
        /// Overwrites the duration when the detail line has one. For NotAnswered records the whole
        /// duration becomes ring time and talk time becomes 0: 00:00:24 gives ring 24 and duration
        /// 0. Otherwise ring time is AnswerTime minus StartTime when both parse, so an answer 24
        /// seconds after the start gives 24; if either fails to parse, ring time is 0.
        /// </summary>
        private static void ParseRecordDuration(CallItem call, Dictionary<DetailsRowField, string> fields)
        {
            if (!fields[DetailsRowField.Dur].IsNullOrEmpty())
            {
                call.CallDurationSeconds = Convert.ToInt32(TimeSpan.Parse(fields[DetailsRowField.Dur]).TotalSeconds);
            }

            if (call.RecordType == RecordTypeEnum.NotAnswered)
            {
                call.RingTimeSeconds = call.CallDurationSeconds;
                call.CallDurationSeconds = 0;
            }
            else
            {
                if (IsDateTimeTCX(fields[DetailsRowField.StartTime]) &&
                    IsDateTimeTCX(fields[DetailsRowField.AnswerTime]))
                {
                    call.RingTimeSeconds = Convert.ToInt32((ConvertDateTimeTCX(fields[DetailsRowField.AnswerTime]) -
                                                           ConvertDateTimeTCX(fields[DetailsRowField.StartTime])).TotalSeconds);
                }
                else
                {
                    call.RingTimeSeconds = 0;
                }
            }
        }

        /// <summary>
        /// Saves the record, then stores its ID as ParentCallID if none is set yet. Because _call
        /// is reused, every later save of the same call carries that ID.
        /// </summary>
        private void ParseWriteRecord(CallItem callRecord)
        {
            _databaseWriter.Save(callRecord);

            if (!callRecord.ParentCallID.HasValue)
            {
                callRecord.ParentCallID = callRecord.ID;
            }
        }

        /// <summary>
        /// Tries en-US first, then the current culture, so a month-first slash date is read
        /// month-first even on a day-first system. It uses the same order as ConvertDateTimeTCX, so
        /// a true result means conversion will succeed.
        /// </summary>
        private static bool IsDateTimeTCX(string strDate)
        {
            DateTime converted;

            if (DateTime.TryParse(strDate, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, out converted))
            {
                return true;
            }

            if (DateTime.TryParse(strDate, CultureInfo.CurrentCulture, DateTimeStyles.None, out converted))
            {
                return true;
            }

            return false;
        }

        private static DateTime ConvertDateTimeTCX(string strdate)
        {
            DateTime converted;

            if (DateTime.TryParse(strdate, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, out converted))
            {
                return converted;
            }

            if (DateTime.TryParse(strdate, CultureInfo.CurrentCulture, DateTimeStyles.None, out converted))
            {
                return converted;
            }

            // Reached only when neither culture parses the text. ParseRecordDuration checks
            // IsDateTimeTCX first.
            throw new ArgumentException();
        }

        /// <summary>
        /// Является ли строка валидной
        /// </summary>
        public Boolean IsValidRow(string row)
        {
            // Applies the same three tests as ParseRow, in the same order, so the result depends
            // on parser state. A numeric line is valid only right after a start line, and detail
            // lines only once a start line has been parsed.
            if (row.IsNullOrEmpty())
            {
                return false;
            }

            if (row.IsNullOrWhitespace())
            {
                return false;
            }

            //Start line (Call), i.e.
            //Call,119942604543,0,30030116142660,8,5601,0,0,testVersion,8.0.0.3160,8,,,0,,Fri Mar 30 2001 15:43:36 GMT,1,
            if (row.StartsWith("Call "))
            {
                return true;
            }

            //Second line (CallDetail Row Count), i.e.
            //1 
            if (row.IsNumeric() && _waitForLine == 2)
            {
                return true;
            }

            //All Detail lines (CallDetail), i.e.
            //CallDetail, 1,5555,AnsQueue,, VD1, 5555, NotAnswered, Sun Mar 25 2001 10:53:17 GMT, Sun Mar 25 2001 10:53:41 GMT,00:00:00, 3, 1, 0, 0,
            if (row.StartsWith("CallDetail ") && _startFields != null)
            {
                return true;
            }

            return false;
        }
    }
}
