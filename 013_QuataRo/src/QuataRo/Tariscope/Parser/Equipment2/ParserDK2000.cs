/*
 * Turns fixed-width 105-character text rows into CallItem records, one row per ParseRow call.
 * ParseRow checks each row with IsRowValid, slices fixed column ranges into call fields and
 * normalises the party fields with ParseNumber. Rows flagged as hook-flash or conference legs are
 * linked through two per-instance dictionaries keyed by IdentityKey. Held and parent calls are
 * therefore only matched when related rows arrive in order.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;

namespace QuataRo.Tariscope.Parser.Equipment2
{
    public class ParserDK2000 : ParserTextStream
    {
        #region Constructors
        public ParserDK2000() : base()
        {
        }

        public ParserDK2000(string connectionString) : base(connectionString)
        {
        }

        public ParserDK2000(string connectionString, CallsController databaseWriter)
            : base(connectionString, databaseWriter)
        {
        }
        #endregion

        #region IParser implementation

        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "Wyatts DK2000, Reuters Voice Systems DK2000/SNX/MRX digital switches";

                case "PREFERREDSOURCE":
                    return "Serial port";

                default:
                    return base.CustomCommand(parameters);
            }
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.BinaryCdr:
                    return true;

                default:
                    return base.IsSupported(featureType);
            }
        }

        public override string PBXName { get; } = "Wyatts DK2000";
        #endregion

        /// <summary>
        /// These dictionaries live as long as the parser instance. An on-hook entry is removed once
        /// its hook-flash leg uses it, and a repeated on-hook key replaces the stored call. A
        /// conference entry is replaced by the first leg of a later conference under its key.
        /// </summary>
        private Dictionary<string, CallItem> callsOnHook = new Dictionary<string, CallItem>();
        private Dictionary<string, CallItem> callsConference = new Dictionary<string, CallItem>();

        #region Basic parser operations

        /// <summary>
        /// Rows failing IsRowValid are dropped silently. The zero-based columns are as follows: 0
        /// gives the direction and 2-14 the date and time. 16-21 and 23-28 hold the originator and
        /// terminator, and 30-51 the dialled number. 53-58 hold the duration and 60-63 the ring
        /// time. 70-72 hold the auth code, 74-76 the analysis flags and 81-104 the caller ID.
        /// </summary>
        protected override void ParseRow(string row)
        {
            if (!IsRowValid(row))
            {   // check if row is ok
                return;
            }

            try
            {
                CallItem newCall = DatabaseWriter.CreateCall();

                if (row.Substring(0, 1) == "I")
                    newCall.CallDirection = CallDirection.Incoming;
                else
                    newCall.CallDirection = CallDirection.Outgoing;

                newCall.Terminator = ParseNumber(row.Substring(23, 6));
                newCall.Originator = ParseNumber(row.Substring(16, 6));

                newCall.CallDateTime = DateTime.ParseExact(row.Substring(2, 13), "yyMMdd HHmmss", CultureInfo.InvariantCulture);
                newCall.Dialnumber = row.Substring(30, 22);

                // int.TryParse accepts surrounding spaces, so a padded value such as "    42"
                // gives 42 seconds. A '*' stores 999999, a '=' drops the row without saving it,
                // and any other unparsable value marks the call not answered with 0 seconds.
                string durationChecker = row.Substring(53, 6);
                {
                    if (int.TryParse(durationChecker, out int checkInt))
                        newCall.CallDurationSeconds = checkInt;
                    else if (durationChecker.Contains("*"))
                    {
                        newCall.CallDurationSeconds = 999999;
                    }
                    else if (durationChecker.Contains("="))
                    {
                        return;
                    }
                    else
                    {
                        newCall.RecordType = RecordTypeEnum.NotAnswered;
                        newCall.CallDurationSeconds = 0;
                    }
                }

                string ringTimeChecker = row.Substring(60, 4);
                if (ringTimeChecker.IsNullOrWhitespace())
                {
                    newCall.RingTimeSeconds = 0;
                }
                else
                {
                    // A non-blank ring time that is not a number makes int.Parse throw, and the
                    // catch below passes that exception on to the caller.
                    newCall.RingTimeSeconds = int.Parse(ringTimeChecker);
                }

                newCall.AuthCode = row.Substring(70, 3);

                newCall.CLID = row.Substring(81, 24);

                string call_analysis_results = row.Substring(74, 3);

                // Several flags can appear in one row. They are tested in this order, and a later
                // match can overwrite the record type or hold time set by an earlier one.
                bool callIsOnHook = false, callIsConference = false;
                if (call_analysis_results.Contains("H"))
                {
                    newCall.HoldTimeSeconds = 1;
                    callIsOnHook = true;
                }
                if (call_analysis_results.Contains("R"))
                {
                    newCall.RecordType = RecordTypeEnum.Regular;
                    callIsConference = true;
                }
                if (call_analysis_results.Contains("C"))
                {
                    newCall.RecordType = RecordTypeEnum.Regular;
                    callIsConference = true;
                }
                if (call_analysis_results.Contains("T"))    //Disconnected
                {
                    newCall.RecordType = RecordTypeEnum.Regular;
                }
                if (call_analysis_results.Contains("O"))
                {   //On Hook Flash
                    // The hook-flash leg adds the stored call's duration to its own: a stored 30
                    // seconds and this row's 45 give 75. Without a stored call the row keeps its
                    // own values.
                    if (callsOnHook.ContainsKey(IdentityKey(newCall)))
                    {
                        CallItem baseCall = callsOnHook[IdentityKey(newCall)];
                        newCall.CallDurationSeconds += baseCall.CallDurationSeconds;
                        newCall.HoldTimeSeconds = 1;
                        callsOnHook.Remove(IdentityKey(newCall));
                    }
                }
                if (call_analysis_results.Contains("E"))
                {
                    newCall.HoldTimeSeconds = 1;
                }

                // An on-hook row is only stored, not saved here; its duration reaches the database
                // through the later hook-flash leg. Because the hook-flash check runs first, a row
                // carrying both flags consumes the old entry and then stores itself.
                if (callIsOnHook)
                {   // detect call which are on hook, suposedly just first incoming call
                    callsOnHook[IdentityKey(newCall)] = newCall;
                }
                else if (callIsConference && callsConference.ContainsKey(IdentityKey(newCall))
                    && newCall.CallDateTime <= callsConference[IdentityKey(newCall)].CallDateTime.AddSeconds(callsConference[IdentityKey(newCall)].CallDurationSeconds))
                {
                    // Later conference legs that start before the first leg saved under the same
                    // key has ended point to it. This relies on Save having assigned that first
                    // call's ID.
                    newCall.ParentCallID = callsConference[IdentityKey(newCall)].ID;
                    DatabaseWriter.Save(newCall);
                }
                else if (callIsConference)
                {
                    // A first leg, or one that starts after the stored first leg ended, begins a
                    // conference.
                    DatabaseWriter.Save(newCall);
                    callsConference[IdentityKey(newCall)] = newCall;
                }
                else
                {
                    DatabaseWriter.Save(newCall);
                }
            }
            catch (System.Exception)
            {
                // Rethrows with the original stack trace, so no error is handled here.
                throw;
            }
        }

        /// <summary>
        /// Incoming calls are keyed by the originator and all others by the terminator, so both
        /// dictionaries match legs on the parsed party field.
        /// </summary>
        private static string IdentityKey(CallItem call)
        {
            return (call.CallDirection == CallDirection.Incoming) ?
                call.Originator :
                call.Terminator;
        }

        /// <summary>
        /// A row must be exactly 105 characters long and have numeric date (2-7) and time (9-14)
        /// columns; the character at 8 is not checked.
        /// </summary>
        private static bool IsRowValid(string row)
        {
            // Check row if it's valid ... skip if not
            if (row.Length != 105)
                return false;

            if (!int.TryParse(row.Substring(2, 6), out int checkInt))
                return false;

            if (!int.TryParse(row.Substring(9, 6), out checkInt))
                return false;

            return true;
        }

        /// <summary>
        /// The second character selects the format and the first is ignored. For C, the rest is
        /// parsed as a trunk number, so " C0012" gives FormatTrunkLeg(12), and a non-numeric rest
        /// makes int.Parse throw. Every other prefix returns the characters after it unchanged.
        /// </summary>
        private static string ParseNumber(string number)
        {
            string numPrefix = number.Substring(1, 1);
            string returnNumber = string.Empty;
            switch (numPrefix)
            {
                case "C":   //Trunk
                    returnNumber = ParserCommon.FormatTrunkLeg(int.Parse(number.Substring(2)));
                    break;
                case "U":   //Very known numbers

                    returnNumber = number.Substring(2);
                    break;
                default:    //Other known numbers
                    returnNumber = number.Substring(2);
                    break;
            }
            return returnNumber;
        }
        #endregion

    }
}
