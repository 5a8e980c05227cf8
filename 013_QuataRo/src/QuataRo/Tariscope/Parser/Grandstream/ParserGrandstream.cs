/*
 * Turns each Grandstream text CDR row into a saved call record. ParseRow checks the row with
 * CallGrandstream and maps its user-field category to a call direction and party fields. It then
 * derives timing, record type and terminate reason, and saves the call through DatabaseWriter.
 * OnEquipmentChanged must run before any row is parsed, because it creates the Uniqueid-to-call-ID
 * dictionary and the SIP regex that ParseRow and GetSipNumber use. Rows that share a Uniqueid are
 * linked, and the first one saved becomes the parent of later ones.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;

namespace QuataRo.Tariscope.Parser.Grandstream
{
    public class ParserGrandstream : ParserTextStream
    {
        /// <summary>
        /// The setter ignores the assigned value and always sets the base encoding to UTF-8, so
        /// input is decoded as UTF-8 whatever is configured.
        /// </summary>
        override public Encoding Encoding
        {
            get
            {
                return base.Encoding;
            }

            set
            {
                base.Encoding = Encoding.UTF8;
            }
        }

        public override string PBXName { get; } = "Grandstream";
        /// <summary>
        /// Matches a word, '@', then either four 1–3 digit groups or a word, and the dots here
        /// match any character; e.g. "SIP/1001@pbx-ab" yields "1001@pbx", because \w stops at '-'.
        /// </summary>
        private static string _regexSipString = @"\w+@((\d{1,3}.\d{1,3}.\d{1,3}.\d{1,3})|(\w+))";
        /// <summary>
        /// Static but rebuilt on every equipment change; it is null until OnEquipmentChanged has
        /// run.
        /// </summary>
        private static Regex _regexSip = null;
        /// <summary>
        /// Maps a CDR Uniqueid to the database ID of the first call saved with it; it is replaced
        /// by an empty dictionary on each equipment change.
        /// </summary>
        private Dictionary<string, long> _idsDictionary = null;

        public ParserGrandstream() { }
        public ParserGrandstream(string connectionString) : base(connectionString) { }
        public ParserGrandstream(string connection, CallsController datadaseWriter)
            : base(connection, datadaseWriter)
        { }

        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();

            _idsDictionary = new Dictionary<string, long>();
            _regexSip = new Regex(_regexSipString);
        }

        public override object CustomCommand(string[] parameters)
        {
            // Throws if parameters is empty; unrecognised commands fall through to the base class.
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "UCM6100/UCM6510 IP PBX Appliance";
                case "PREFERREDSOURCE":
                    return "SFTP Server";
            }

            return base.CustomCommand(parameters);
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            if (featureType == PbxParserFeature.SearchByCallId)
            {
                return true;
            }

            return base.IsSupported(featureType);
        }

        protected override void ParseRow(string RowText)
        {
            // Invalid rows are dropped silently, before any call item is created.
            if (!CallGrandstream.IsRowValid(RowText)) { return; }

            try
            {
                var callX = new CallGrandstream(RowText);

                CallItem call = DatabaseWriter.CreateCall();

                // A user field outside these four leaves direction and parties as CreateCall
                // returned them. Trunk sides are filled with ParserCommon.FormatTrunkLeg(0), and
                // Transit calls have a trunk on both ends.
                switch (callX.Userfield)
                {
                    case "Inbound":
                        call.CallDirection = CallDirection.Incoming;
                        call.CLID = callX.Src;
                        call.Originator = ParserCommon.FormatTrunkLeg(0);
                        call.Terminator = callX.Dst;
                        break;
                    case "Outbound":
                        call.CallDirection = CallDirection.Outgoing;
                        call.Originator = callX.Src;
                        call.Terminator = ParserCommon.FormatTrunkLeg(0);
                        call.Dialnumber = callX.Dst;
                        break;
                    case "Internal":
                        call.CallDirection = CallDirection.Internal;
                        call.Originator = callX.Src;
                        call.Terminator = callX.Dst;
                        break;
                    case "External":
                        call.CallDirection = CallDirection.Transit;
                        call.CLID = callX.Src;
                        call.Dialnumber = callX.Dst;
                        call.Originator = ParserCommon.FormatTrunkLeg(0);
                        call.Terminator = ParserCommon.FormatTrunkLeg(0);
                        break;
                }

                call.OriginatorAux = callX.Clid;
                // Takes the first user@host token from Lastdata; no match gives an empty string.
                call.TerminatorAux = GetSipNumber(callX.Lastdata);

                // DateTime.Parse uses the current culture, so an unparsable Start throws and the
                // catch below logs it and skips the row.
                call.CallDateTime = DateTime.Parse(callX.Start);
                if (!string.IsNullOrEmpty(callX.Answer))
                {
                    call.RingTimeSeconds = (DateTime.Parse(callX.Answer) - call.CallDateTime).Seconds;
                }

                // A failed parse leaves duration or talkTime at 0.
                int.TryParse(callX.Duration, out int duration);
                if (int.TryParse(callX.Billsec, out int talkTime))
                {
                    call.CallDurationSeconds = talkTime;
                }

                // Overwrites the answer-based value set above: ring time is total duration minus
                // billed seconds, e.g. Duration 45 and Billsec 30 give 15, and a non-numeric
                // Billsec gives the whole duration.
                call.RingTimeSeconds = duration - talkTime;
                call.AuthCode = callX.Accountcode;
                call.RecordType = GetRecordType(callX.Action_type);
                call.TerminateReason = GetTerminateReason(callX.Disposition);

                // The first row with a Uniqueid is saved without a parent, and the ID the call
                // holds after Save is remembered; later rows with the same Uniqueid get that ID as
                // ParentCallID.
                if (!_idsDictionary.TryGetValue(callX.Uniqueid, out long parentId))
                {
                    DatabaseWriter.Save(call);
                    _idsDictionary.Add(callX.Uniqueid, call.ID);
                    Logger.Info($"GlobalCallId: {callX.AcctId} {call.ID}");
                }
                else
                {
                    call.ParentCallID = parentId;
                    DatabaseWriter.Save(call);
                    Logger.Info($"GlobalCallId: {callX.AcctId} {call.ID}");
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        private static string GetSipNumber(string row)
        {
            return _regexSip.Match(row).Value;
        }

        private static RecordTypeEnum GetRecordType(string actionType)
        {
            // Keeps only the text before the first '[', so "TRANSFER[...]" maps like "TRANSFER"
            // and a string without '[' is kept whole; a null actionType throws here and ParseRow's
            // catch logs it.
            actionType = actionType.Split('[')[0];

            // Ring groups are reported as conferences and call forwards as transfers; anything
            // else, empty included, is Regular.
            switch (actionType)
            {
                case RecordTypeGrandstream.Conference:
                    return RecordTypeEnum.Conference;
                case RecordTypeGrandstream.Transfer:
                    return RecordTypeEnum.Transfer;
                case RecordTypeGrandstream.RingGroup:
                    return RecordTypeEnum.Conference;
                case RecordTypeGrandstream.CallForward:
                    return RecordTypeEnum.Transfer;
                default:
                    return RecordTypeEnum.Regular;
            }
        }

        private static EnumTerminateReason GetTerminateReason(string terminateReason)
        {
            // FAILED, ANSWERED and any unknown disposition all end as NormalCallClearing; the
            // match is exact and case-sensitive.
            switch (terminateReason)
            {
                case TerminateReasonGrandstream.NoAnswer:
                    return EnumTerminateReason.NoAnswerUserAlterted;
                case TerminateReasonGrandstream.Busy:
                    return EnumTerminateReason.UserBusy;
                case TerminateReasonGrandstream.Failed:
                    return EnumTerminateReason.NormalCallClearing;
                default:
                    return EnumTerminateReason.NormalCallClearing;
            }
        }
    }
}
