/*
 * Reads AudioCodes Mediant gateway CDR text and saves one call per call-end record. ParseRow tries
 * the pipe-delimited Mediant 1000 layout first and the fixed-width Mediant 800 layout second, so a
 * row both accept is handled as Mediant 1000 and a row neither accepts is ignored. Each path
 * builds a CallItem from the parsed fields and maps direction to originator, terminator, CLID and
 * dial number. It then saves the call through DatabaseWriter. OnEquipmentChanged loads the store
 * data that Mediant 1000 rows use to tell outgoing from incoming calls, and Mediant 1000 rows are
 * also de-duplicated by SIP call ID.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser.Parsers.Mediant;
using QuataRo.Shared.Logger;

namespace QuataRo.Tariscope.Parser.Mediant
{
    public class ParserMediant : ParserTextStream
    {
        public override string PBXName { get; } = "Audio Codes Mediant";
        /// <summary>
        /// Stays null until OnEquipmentChanged runs; until then Mediant1000 treats every call as
        /// Internal.
        /// </summary>
        public MediantParserStoreData _cdrFormat;

        /// <summary>
        /// Passed to both row types; Mediant 800 matches numbers against it and against "0542" to
        /// decide direction.
        /// </summary>
        const string Prefix = "542";

        /// <summary>
        /// Used as a set of SIP call IDs already saved, so only the keys matter. Entries are kept
        /// for the parser's lifetime, so a repeated CALL_END for the same ID is saved only once.
        /// </summary>
        private Dictionary<string, string> _processedCalls = new Dictionary<string, string>();
        /// <summary>
        /// Holds the last call without a SIP call ID seen for each source number, which
        /// IsProcessedCallWithoutSipCallId compares against.
        /// </summary>
        private Dictionary<string, Mediant1000> _callsWithoutSipCallId = new Dictionary<string, Mediant1000>();

        public ParserMediant()
        {
        }

        public ParserMediant(string connectionString) : base(connectionString)
        {
        }

        public ParserMediant(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter)
        {
        }

        public override object CustomCommand(string[] parameters)
        {
            if (parameters[0] == "EQUIPMENT")
            {
                return $"Audio Codes Mediant 800B/1000B Gateway & E-SBC";
            }

            return base.CustomCommand(parameters);
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.SearchByCallId:
                case PbxParserFeature.SearchByAgent:
                    return true;
                default:
                    return base.IsSupported(featureType);
            }
        }

        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();
            // Reloaded on each equipment change; its Records list drives Mediant 1000 direction
            // detection.
            _cdrFormat = ReadCdrFormat(new MediantParserStoreData());
        }

        protected override void ParseRow(string rowText)
        {
            if (Mediant1000.IsValidRow(rowText))
            {
                ParseMediant1000(rowText);
            }
            else if (Mediant800.IsValidRow(rowText))
            {
                ParseMediant800(rowText);
            }
        }
        private void ParseMediant1000(string rowText)
        {
            // Only CALL_END records become calls; IsValidRow has already confirmed that the type
            // parses, so GetRecordType does not throw here.
            if (Mediant1000.GetRecordType(rowText) != MediantRecordType.CALL_END)
            {
                return;
            }

            try
            {
                var ch = new Mediant1000(rowText, Prefix, _cdrFormat);
                // A SIP call ID that was already saved marks this CALL_END as a duplicate, and it
                // is skipped.
                if (_processedCalls.ContainsKey(ch.SipCallId))
                {
                    return;
                }

                if (string.IsNullOrEmpty(ch.SipCallId))
                {
                    if (IsProcessedCallWithoutSipCallId(ch))
                    {
                        return;
                    }

                    _callsWithoutSipCallId[ch.SrcNumber] = ch;
                }
                else
                {
                    // Recorded before saving, so a row that later fails in this try block still
                    // marks its ID as processed.
                    _processedCalls.Add(ch.SipCallId, String.Empty);
                }

                CallItem call = DatabaseWriter.CreateCall();
                call.CallDirection = ch.Direction;
                call.CallDurationSeconds = ch.DurationSeconds;
                // The call is timestamped at release. E.g. setup 10:00:00 and connect 10:00:12
                // give 12 seconds of ringing, and an unanswered call released at 10:00:30 gives
                // 30.
                call.CallDateTime = ch.ReleaseTime;
                // Ring time runs from setup to connect; an unanswered call rings until release.
                call.RingTimeSeconds = ch.ConnectTime == DateTime.MinValue
                    ? (int)(ch.ReleaseTime - ch.SetupTime).TotalSeconds
                    : (int)(ch.ConnectTime - ch.SetupTime).TotalSeconds;

                // NORMAL_CALL_CLEAR and unlisted reasons leave TerminateReason as CreateCall set
                // it; NO_USER_RESPONDING shares the no-answer value with
                // NO_ANSWER_FROM_USER_ALERTED.
                switch (ch.TrmReason)
                {
                    case Mediant1000TerminateReason.GWAPP_NORMAL_CALL_CLEAR:
                        break;
                    case Mediant1000TerminateReason.GWAPP_NO_ROUTE_TO_DESTINATION:
                        call.TerminateReason = EnumTerminateReason.NoRouteToDestination;
                        break;
                    case Mediant1000TerminateReason.GWAPP_NO_ANSWER_FROM_USER_ALERTED:
                        call.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted;
                        break;
                    case Mediant1000TerminateReason.GWAPP_USER_BUSY:
                        call.TerminateReason = EnumTerminateReason.UserBusy;
                        break;
                    case Mediant1000TerminateReason.RELEASE_BECAUSE_TRUNK_DISCONNECTED:
                        call.TerminateReason = EnumTerminateReason.CallRejected;
                        break;
                    case Mediant1000TerminateReason.GWAPP_UNASSIGNED_NUMBER:
                        call.TerminateReason = EnumTerminateReason.UnassignedNumber;
                        break;
                    case Mediant1000TerminateReason.GWAPP_NO_USER_RESPONDING:
                        call.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted;
                        break;
                    case Mediant1000TerminateReason.GWAPP_NORMAL_UNSPECIFIED:
                        call.TerminateReason = EnumTerminateReason.Unknown;
                        break;
                }

                // The fixed leg "L000000" takes the trunk side: it is the originator of incoming
                // calls and the terminator of outgoing ones, while the external number goes to
                // CLID or Dialnumber.
                switch (call.CallDirection)
                {
                    case CallDirection.Internal:
                        call.Originator = ch.SrcNumber;
                        call.Terminator = ch.DstNumber;
                        break;
                    case CallDirection.Incoming:
                        call.Originator = "L000000";
                        call.Terminator = ch.DstNumber;
                        call.CLID = ch.SrcNumber;
                        break;
                    case CallDirection.Outgoing:
                        call.Dialnumber = ch.DstNumber;
                        call.Originator = ch.SrcNumber;
                        call.Terminator = "L000000";
                        break;
                }

                DatabaseWriter.Save(call);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }
        private void ParseMediant800(string rowText)
        {
            // As with Mediant 1000 rows, only CALL_END is kept; this path has no SIP call ID
            // de-duplication and sets no terminate reason.
            if (Mediant800.GetRecordType(rowText) != MediantRecordType.CALL_END)
            {
                return;
            }

            try
            {
                // Numbers starting with "542" or "0542" count as local when deciding direction.
                var ch = new Mediant800(rowText,
                    new List<string>() { Prefix, "0542" });

                CallItem call = DatabaseWriter.CreateCall();
                call.CallDirection = ch.Direction;
                call.CallDurationSeconds = ch.DurationSeconds;
                call.CallDateTime = ch.ReleaseTime;
                // Uses the same ring-time rule as the Mediant 1000 path: setup to connect, or
                // setup to release when the call never connected.
                call.RingTimeSeconds = ch.ConnectTime == DateTime.MinValue
                    ? (int)(ch.ReleaseTime - ch.SetupTime).TotalSeconds
                    : (int)(ch.ConnectTime - ch.SetupTime).TotalSeconds;

                switch (call.CallDirection)
                {
                    case CallDirection.Internal:
                        call.Originator = ch.SrcNumber;
                        call.Terminator = ch.DstNumber;
                        break;
                    case CallDirection.Incoming:
                        call.Originator = "L000000";
                        call.Terminator = ch.DstNumber;
                        call.CLID = ch.SrcNumber;
                        break;
                    case CallDirection.Outgoing:
                        call.Dialnumber = ch.DstNumber;
                        call.Originator = ch.SrcNumber;
                        call.Terminator = "L000000";
                        break;
                }

                DatabaseWriter.Save(call);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// A call counts as already seen when the stored call for the same source number has the
        /// same destination and this setup is less than 5 seconds after it. E.g. 3 seconds later is
        /// a duplicate and 7 is not; a setup earlier than the stored one gives a negative
        /// difference and also counts.
        /// </summary>
        private bool IsProcessedCallWithoutSipCallId(Mediant1000 call)
        {
            if (_callsWithoutSipCallId.ContainsKey(call.SrcNumber))
            {
                var processedCall = _callsWithoutSipCallId[call.SrcNumber];

                if (processedCall.DstNumber == call.DstNumber)
                {
                    var setupDateDif = (call.SetupTime - processedCall.SetupTime).TotalSeconds;

                    if (setupDateDif < 5)
                    {
                        return true;
                    }
                }
            }

            return false;
        }
    }
}
