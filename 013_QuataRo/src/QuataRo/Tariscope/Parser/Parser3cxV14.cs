using System;
using System.Collections.Generic;
using System.Globalization;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Парсер 3CX второй версии
    /// </summary>
    public class Parser3cxV14
    {

        /// <summary>
        /// Its Fields list decides which column holds which value. It also supplies the time-zone
        /// switch and the auth code pattern.
        /// </summary>
        private TCXConfiguration _cdrFormat;
        private readonly ICallsController _databaseWriter;


        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        public Parser3cxV14(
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
            // Any exception is logged and ends the line. Causes include a short line, a duplicate
            // in Fields, an unparseable time or a non-numeric trunk. If the failure comes before
            // the parent save, nothing is stored.
            try
            {
                CallItem call = _databaseWriter.CreateCall();

                var fields = row.CsvSplit();
                var cdrFields = new Dictionary<TcxCdrFieldType, string>();

                // Columns beyond Fields.Count are ignored, and a line with fewer columns throws. A
                // duplicate entry in Fields makes Add throw, so every line fails.
                for (int i = 0; i < _cdrFormat.Fields.Count; i++)
                {
                    cdrFields.Add(_cdrFormat.Fields[i], fields[i]);
                }

                try
                {
                    // The fixed year/month/day pattern is tried first; other text falls back to
                    // DateTime.Parse in the current culture.
                    call.CallDateTime = DateTime.ParseExact(cdrFields[TcxCdrFieldType.TimeStart], @"yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
                catch (FormatException)
                {
                    call.CallDateTime = DateTime.Parse(cdrFields[TcxCdrFieldType.TimeStart]);
                }

                if (_cdrFormat.CorrectTimeZone)
                {
                    call.CallDateTime = call.CallDateTime.ToLocalTime();
                }

                // Must be set before UpdateCallParties, which branches on it and may change
                // Unknown to Incoming.
                call.CallDirection = GetCallDirection(cdrFields);
                var childrenCalls = new List<CallItem>();
                UpdateCallParties(call, cdrFields, childrenCalls);

                var durationSeconds = 0;

                if (!cdrFields[TcxCdrFieldType.Duration].IsNullOrWhitespace())
                {
                    // 00:02:05 gives 125 seconds.
                    durationSeconds = Convert.ToInt32(TimeSpan.Parse(cdrFields[TcxCdrFieldType.Duration]).TotalSeconds);
                }

                // With extra legs the talk time goes to the last child. The parent keeps it only
                // when that child is outgoing. Example: two children and 125 seconds give the
                // second child 125, while the first keeps 0 from CreateChildCall.
                if (childrenCalls.Count > 0)
                {
                    call.RecordType = RecordTypeEnum.Transfer;
                    childrenCalls[childrenCalls.Count - 1].CallDurationSeconds = durationSeconds;
                    if (childrenCalls[childrenCalls.Count - 1].CallDirection == CallDirection.Outgoing)
                    {
                        call.CallDurationSeconds = durationSeconds;
                    }
                }
                else
                {
                    call.CallDurationSeconds = durationSeconds;
                }


                // Only the parent's Dialnumber is split, and UpdateCallParties sets it only for
                // outgoing calls. With a pattern of length 2, 991234 becomes auth code 99 and
                // number 1234.
                if (_cdrFormat.AuthCodePattern.IsNotEmpty() &&
                 call.Dialnumber.IsLike(_cdrFormat.AuthCodePattern + "*") &&
                 _cdrFormat.AuthCodePattern.Length < call.Dialnumber.Length)
                {

                    call.AuthCode = call.Dialnumber.Substring(0, _cdrFormat.AuthCodePattern.Length);
                    call.Dialnumber = call.Dialnumber.Substring(_cdrFormat.AuthCodePattern.Length);

                }
              

                // The parent is saved first so its ID is available as each child's ParentCallID.
                _databaseWriter.Save(call);

                for (int i = 0; i < childrenCalls.Count; i++)
                {
                    childrenCalls[i].RecordType = RecordTypeEnum.Transfer;
                    childrenCalls[i].ParentCallID = call.ID;
                    _databaseWriter.Save(childrenCalls[i]);
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                return;
            }
        }

        /// <summary>
        /// Fills Originator, Terminator, CLID and Dialnumber according to direction and appends one
        /// child per extra leg. In the internal and incoming branches the first two numeric chain
        /// entries (chainStarts) are skipped, so only entries from index 2 on become children. A
        /// chain of 101;102;103 gives one child ending at 103.
        /// </summary>
        private void UpdateCallParties(CallItem call, Dictionary<TcxCdrFieldType, string> fields, List<CallItem> childrenCalls)
        {
            var chain = GetChain(fields);

            int chainStarts = 2;

            switch (call.CallDirection)
            {
                case CallDirection.Internal:
                    call.Originator = fields[TcxCdrFieldType.FromDn];
                    call.Terminator = fields[TcxCdrFieldType.DialNo];

                    if (chain.Count > chainStarts)
                    {
                        for (int i = chainStarts; i < chain.Count; i++)
                        {
                            var tempCall = CreateChildCall(call);
                            tempCall.Originator = fields[TcxCdrFieldType.FromDn];
                            tempCall.Terminator = chain[i];
                            childrenCalls.Add(tempCall);
                        }
                    }

                    break;
                case CallDirection.Incoming:
                    // FromDn must be an integer trunk number here, or Int32.Parse throws and the
                    // line is dropped. Dashes are removed from the dialled number, so 12-34
                    // becomes 1234.
                    call.Originator = ParserCommon.FormatTrunkLeg(Int32.Parse(fields[TcxCdrFieldType.FromDn]));
                    call.Terminator = fields[TcxCdrFieldType.DialNo].Replace("-", "");
                    call.CLID = fields[TcxCdrFieldType.FromNo];

                    if (chain.Count > chainStarts)
                    {
                        for (int i = chainStarts; i < chain.Count; i++)
                        {
                            var tempCall = CreateChildCall(call);
                            tempCall.Originator = call.Originator;
                            tempCall.Terminator = chain[i];
                            tempCall.CLID = fields[TcxCdrFieldType.FromNo];
                            childrenCalls.Add(tempCall);
                        }
                    }
                    break;
                case CallDirection.Outgoing:
                    call.Originator = fields[TcxCdrFieldType.FromDn];
                    try
                    {
                        // The trunk is at most the first six characters of ToDn, so 12345678 gives
                        // 123456. Text that fails to parse becomes trunk 0 instead of dropping the
                        // line.
                        if(fields[TcxCdrFieldType.ToDn].Length < 6)
                        {
                            call.Terminator = ParserCommon.FormatTrunkLeg(Int32.Parse(fields[TcxCdrFieldType.ToDn]));
                        }
                        else
                        {
                            call.Terminator = ParserCommon.FormatTrunkLeg(Int32.Parse(((fields[TcxCdrFieldType.ToDn]).Substring(0, 6))));
                        }
                    }
                    catch (Exception)
                    {
                        call.Terminator = ParserCommon.FormatTrunkLeg(0);
                    }
                    call.Dialnumber = fields[TcxCdrFieldType.DialNo];

                    if (chain.Count > chainStarts)
                    {
                        // This loop starts at index 1, unlike the other branches, but runs only
                        // with more than two entries. Entries equal to FinalDn are skipped. Each
                        // other entry becomes a child dialling it over the parent's trunk, from
                        // FinalDn, or from FromDn when FinalDn is EndCall.
                        for (int i = 1; i < chain.Count; i++)
                        {
                            if (fields[TcxCdrFieldType.FinalDn] != chain[i])
                            {
                                CallItem tempCall = CreateChildCall(call);
                                if (fields[TcxCdrFieldType.FinalDn] == "EndCall")
                                {
                                    tempCall.Originator = fields[TcxCdrFieldType.FromDn];
                                }
                                else
                                {
                                    tempCall.Originator = fields[TcxCdrFieldType.FinalDn];
                                }
                                tempCall.Terminator = call.Terminator;
                                tempCall.Dialnumber = chain[i];
                                childrenCalls.Add(tempCall);
                            }
                        }
                    }
                    break;
                case CallDirection.Unknown:
                    // An unknown call whose final destination differs from the dialled number is
                    // read as an incoming transfer when a chain cell after the first is an
                    // extension. The parent becomes trunk FromDn to DialNo, and one outgoing child
                    // runs from DialNo to trunk ToDn, with plus signs removed, dialling FinalDn.
                    // Only the first such cell counts, and the raw Chain text is scanned rather
                    // than GetChain's list.
                    if (fields[TcxCdrFieldType.DialNo] != fields[TcxCdrFieldType.FinalDn])
                    {
                        string[] cellList = fields[TcxCdrFieldType.Chain].Split(';');
                        for (int i = 0; i < cellList.Length; i++)
                        {
                            if (cellList[i].StartsWith("Ext.") && i > 0)
                            {
                                call.CallDirection = CallDirection.Incoming;
                                call.Originator = ParserCommon.FormatTrunkLeg(Int32.Parse(fields[TcxCdrFieldType.FromDn]));
                                call.Terminator = fields[TcxCdrFieldType.DialNo];
                                call.CLID = fields[TcxCdrFieldType.FromNo];
                                call.RecordType = RecordTypeEnum.Transfer;
                                CallItem tempCall = CreateChildCall(call);
                                tempCall.Originator = fields[TcxCdrFieldType.DialNo];
                                tempCall.Terminator = ParserCommon.FormatTrunkLeg(Int32.Parse(fields[TcxCdrFieldType.ToDn].Replace("+", "")));
                                tempCall.Dialnumber = fields[TcxCdrFieldType.FinalDn];
                                tempCall.CallDirection = CallDirection.Outgoing;
                                childrenCalls.Add(tempCall);
                                return;
                            }
                        }
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Chooses the direction from the Ext. prefix. Both numbers as extensions gives Internal;
        /// only the caller gives Outgoing; the callee as an extension, or a caller of at least 10
        /// characters, gives Incoming; anything else is Unknown. For example, Ext.101 calling
        /// Ext.102 is Internal.
        /// </summary>
        private CallDirection GetCallDirection(Dictionary<TcxCdrFieldType, string> fields)
        {
            var direction = CallDirection.Unknown;

            if (fields[TcxCdrFieldType.FromNo].StartsWith("Ext.") && fields[TcxCdrFieldType.ToNo].StartsWith("Ext."))
            {
                direction = CallDirection.Internal;
            }
            else if (fields[TcxCdrFieldType.FromNo].StartsWith("Ext."))
            {
                direction = CallDirection.Outgoing;
            }
            else if (fields[TcxCdrFieldType.ToNo].StartsWith("Ext.") || (fields[TcxCdrFieldType.FromNo].Length >= 10 && !fields[TcxCdrFieldType.ToNo].StartsWith("Ext.")))
            {
                direction = CallDirection.Incoming;
            }

            return direction;
        }

        /// <summary>
        /// Strips the Chain: label and Ext. prefixes, splits on semicolons, and keeps cells that
        /// parse as a long or start with +, dropping names and statuses. Kept cells are not
        /// trimmed, so surrounding spaces that long.TryParse tolerates stay in the entry.
        /// </summary>
        private List<string> GetChain(Dictionary<TcxCdrFieldType, string> fields)
        {
            var chainCells = fields[TcxCdrFieldType.Chain].Replace("Chain: ", "").Replace("Ext.", "").Split(';');

            var chain = new List<string>();

            long dummyResult = 0;

            for (int i = 0; i < chainCells.Length; i++)
            {
                if (long.TryParse(chainCells[i], out dummyResult) || chainCells[i].Trim().StartsWith("+"))
                {
                    chain.Add(chainCells[i]);
                }
            }

            return chain;
        }

        /// <summary>
        /// Copies only the time and direction from the parent, and talk time starts at 0. ParseRow
        /// sets ParentCallID and RecordType after the parent is saved.
        /// </summary>
        private CallItem CreateChildCall(CallItem parentCall)
        {
            CallItem call = _databaseWriter.CreateCall();
            call.CallDateTime = parentCall.CallDateTime;
            call.CallDirection = parentCall.CallDirection;
            call.CallDurationSeconds = 0;
            return call;
        }

        /// <summary>
        /// Является ли строка валидной
        /// </summary>
        public Boolean IsValidRow(string row)
        {

            // Needs no parser state. A line must have the Call prefix, at least as many columns as
            // Fields lists (which ParseRow's column mapping requires), and one of the marker
            // words.
            if (row.IsNullOrEmpty()) { return false; }

            if (row.IsNullOrWhitespace()) { return false; }

            if (!row.StartsWith("Call ")) { return false; }

            var fieldsCount = row.CsvSplit().Length;
            if (fieldsCount < _cdrFormat.Fields.Count) { return false; }

            // Contains on Chain also matches the Chain: label, so any line with a chain or one of
            // the listed statuses passes.
            if (!row.Contains(TCXV14ValidateConstants.Chain) && 
                !row.Contains(TCXV14ValidateConstants.Failed) && 
                !row.Contains(TCXV14ValidateConstants.NoRouteExists) && 
                !row.Contains(TCXV14ValidateConstants.TargetNotFound) && 
                !row.Contains(TCXV14ValidateConstants.LicenseLimit) &&
                !row.Contains(TCXV14ValidateConstants.NotRegistered) && 
                !row.Contains(TCXV14ValidateConstants.TerminatedByRule) && 
                !row.Contains(TCXV14ValidateConstants.RouteBusy))
            { 
                return false; 
            }

            return true;
        }
    }

}
