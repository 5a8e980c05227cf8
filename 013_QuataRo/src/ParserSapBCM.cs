/*
 * Turns a PBX's text log into call records, one row at a time. ParseRow classifies each row by
 * substring patterns and caches the recognized kinds by the call id found in braces: inbound
 * calls, queue, operator and DTMF transfer legs, join and reject markers, and outgoing legs.
 * Outgoing legs are also linked to a parent id through joinedCalls. Outgoing and DTMF rows are
 * first buffered and joined with the row after them. A CALL_DISCONNECT row merges the cached
 * pieces of its id in time order, derives ring times and durations from the gaps between them,
 * saves them through DatabaseWriter and clears the id from the caches.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Tariscope.Parser;


[assembly: PbxParser(typeof(ParserSapBCM), Id = 8208)]
public class ParserSapBCM : ParserTextStream
{
    private const string PBX_NAME = "SAP BCM";
    private SapBcmCdrFormat _cdrFormat;
    public enum StringTypesEnum
    {
        Outgoing,
        Incoming,
        ITComplete,
        CallInfo,
        DTMF,
        Disconnect,
        Join,
        Reject,
        Unknown
    }

    /// <summary>
    /// GetType returns the enum value whose number equals a list's index. The constructors must
    /// therefore register these lists in StringTypesEnum order, and the first list whose strings
    /// all occur in a row wins.
    /// </summary>
    private List<List<string>> types = new List<List<string>>();

    private List<string> patternOutgoing = new List<string>(){"SipBridge<", "CALL_OUT"};
    private List<string> patternIncoming = new List<string>(){"SipBridge>", "CALL_COMING"};
    private List<string> patternITC = new List<string>(){"SipBridge", "INTERNAL_TRANSFER_COMPLETE", ";ADDR"};
    private List<string> patternCI = new List<string>(){"CALL_INFO", "ADDR"};
    /// <summary>
    /// The surrounding spaces make these match only as space-separated tokens.
    /// </summary>
    private List<string> patternDTMF = new List<string>(){" CALL_TRANSFER "};
    private List<string> patternDisconnect = new List<string>(){"CALL_DISCONNECT", "CAUSE"};
    private List<string> patternJoin = new List<string>(){" doJoin "};
    private List<string> patternReject = new List<string>(){" CALL_REJECTED "};

    /// <summary>
    /// Each cache is keyed by call id and lasts until the disconnect of that id, or of its parent,
    /// clears it. joinedCalls instead maps a parent id to the ids of outgoing legs whose ;CALL_ID
    /// names that parent.
    /// </summary>
    private Dictionary<string, List<CallItem>> outgoingCallsCache = new();
    private Dictionary<string, CallItem> incomingCallsCache = new();
    private Dictionary<string, CallItem> joinedCallsCache = new();
    private Dictionary<string, List<CallItem>> queueCallsCache = new();
    private Dictionary<string, List<CallItem>> operatorCallsCache = new();
    private Dictionary<string, List<CallItem>> DTMFCallsCache = new();
    private Dictionary<string, List<CallItem>> rejectedCallsCache = new();
    private Dictionary<string, List<string>> joinedCalls = new();

    private Regex timeTemplate = new Regex(@"^\d\d\d\d-\d\d-\d\d \d\d:\d\d:\d\d\.\d\d\d");
    /// <summary>
    /// Matches any non-digit; it is used to cut a DTMF transfer target down to its digits.
    /// </summary>
    private Regex numb = new Regex(@"\D");

    /// <summary>
    /// Buffer for an outgoing row. The counter is 0 when idle, 1 once the outgoing row is stored,
    /// and 2 once the row after it has been appended.
    /// </summary>
    private int notCompletedString = 0;
    private string notFullString = "";
    
    private int notCompleteDTMF = 0;
    private string notCompleteStringDTMF = "";

    public ParserSapBCM()
    {
        types.Add(patternOutgoing);
        types.Add(patternIncoming);
        types.Add(patternITC);
        types.Add(patternCI);
        types.Add(patternDTMF);
        types.Add(patternDisconnect);
        types.Add(patternJoin);
        types.Add(patternReject);

        ReturnCall = true;
    }

    public ParserSapBCM(string connectionString) : base(connectionString) 
    {
        types.Add(patternOutgoing);
        types.Add(patternIncoming);
        types.Add(patternITC);
        types.Add(patternCI);
        types.Add(patternDTMF);
        types.Add(patternDisconnect);
        types.Add(patternJoin);
        types.Add(patternReject);
        ReturnCall = true;
    }

    public ParserSapBCM(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter)
    {
        types.Add(patternOutgoing);
        types.Add(patternIncoming);
        types.Add(patternITC);
        types.Add(patternCI);
        types.Add(patternDTMF);
        types.Add(patternDisconnect);
        types.Add(patternJoin);
        types.Add(patternReject);
        ReturnCall = true;
    }

    /// <summary>
    /// Resets every cache, so calls still pending from the earlier equipment are dropped, and loads
    /// the format with ToLocalTimeBCM true as the default. GetDateId reads _cdrFormat, so this must
    /// run before any row is parsed.
    /// </summary>
    protected override void OnEquipmentChanged()
    {
        base.OnEquipmentChanged();
        outgoingCallsCache = new();
        incomingCallsCache = new();
        queueCallsCache = new();
        operatorCallsCache = new();
        DTMFCallsCache = new();
        rejectedCallsCache = new();
        joinedCallsCache = new();
        joinedCalls = new();
        _cdrFormat = ReadCdrFormat<SapBcmCdrFormat>(new SapBcmCdrFormat { ToLocalTimeBCM = true });
    }
    
    /// <summary>
    /// Answers the EQUIPMENT and PREFERREDSOURCE keys in parameters[0]; any other key goes to the
    /// base parser.
    /// </summary>
    public override object CustomCommand(string[] parameters)
    {
        switch (parameters[0])
        {
            case "EQUIPMENT":
                return "SAP Business Communication Management";
            case "PREFERREDSOURCE":
                return "TCP Client";
            default:
                return base.CustomCommand(parameters);
        }
    }
    
    public override bool IsSupported(PbxParserFeature featureType)
    {
        if (featureType == PbxParserFeature.CallRecord) return true;
        return base.IsSupported(featureType);
    }

    public override string PBXName
    {
        get { return PBX_NAME; }
    }
    
    protected override void ParseRow(string row)
    {
        switch (GetType(row))
        {
            case StringTypesEnum.Incoming:
                HandleIncomingCall(row);
                break;
                
            case StringTypesEnum.Outgoing:
                // The outgoing row is only stored here and is handled later, joined with the row
                // after it. A new outgoing row while one is pending replaces the stored one.
                notCompletedString = 1;
                notFullString = row;
                return;
                
            case StringTypesEnum.ITComplete:
                HandleOperatorTransfer(row);
                break;
                
            case StringTypesEnum.CallInfo:
                HandleQueueTransfer(row);
                break;

            case StringTypesEnum.DTMF:
                notCompleteStringDTMF = row;
                notCompleteDTMF = 1;
                return;
                
            case StringTypesEnum.Disconnect:
                HandleDisconnect(row);
                break;
            
            case StringTypesEnum.Join:
                HandleJoin(row);
                break;
            
            case StringTypesEnum.Reject:
                HandleReject(row);
                break;
            default:
                break;
        }

        // Each following row is first handled as its own kind. For example, outgoing row A sets 1,
        // row B is appended to give A+B and 2, and row C then triggers HandleOutgoingCall(A+B)
        // without being appended.
        if (notCompletedString > 0)
        {
            if (notCompletedString == 2)
            {
                notCompletedString = 0;
                HandleOutgoingCall(notFullString);
                // This return skips the DTMF step for row C, so a pending DTMF buffer moves on
                // only with the next row.
                return;
            }
            else
            {
                notFullString += row;
                notCompletedString += 1;
            }
        }

        // DTMF rows are buffered the same way, so HandleDTMFTransfer gets the DTMF row joined with
        // the one row after it.
        if (notCompleteDTMF > 0)
        {
            if (notCompleteDTMF == 2)
            {
                notCompleteDTMF = 0;
                HandleDTMFTransfer(notCompleteStringDTMF);
                return;
            }
            else
            {
                notCompleteStringDTMF += row;
                notCompleteDTMF += 1;
            }
        }
    }

    /// <summary>
    /// Counts how many of a list's strings occur in the row and returns the first list where all of
    /// them do. Enum.Parse of the index text maps 0 to Outgoing and 7 to Reject. Rows that match no
    /// list are Unknown and reach only ParseRow's buffer steps.
    /// </summary>
    public StringTypesEnum GetType(string str)
    {
        for (int i = 0; i < types.Count; i++)
        {
            var count = 0;
            for (int j = 0; j < types[i].Count; j++)
            {
                if (str.Contains(types[i][j]))
                {
                    count++;
                }
            }

            if (count == types[i].Count)
            {
                return (StringTypesEnum)Enum.Parse(typeof(StringTypesEnum), i.ToString());
            }
        }

        return StringTypesEnum.Unknown;
    }

    /// <summary>
    /// Reads the leading yyyy-MM-dd HH:mm:ss.fff timestamp. The parsed value has no time zone kind,
    /// so ToLocalTime treats it as UTC and shifts it by the local offset. With ToLocalTimeBCM off,
    /// the clock time is kept as written.
    /// </summary>
    private void GetDateId(string row, ref CallItem NewCall)
    {
        var date = Convert.ToDateTime(Regex.Match(row, @"^\d\d\d\d-\d\d-\d\d \d\d:\d\d:\d\d\.\d\d\d").Value);
        if (_cdrFormat.ToLocalTimeBCM)
        {
            NewCall.CallDateTime = date.ToLocalTime();
        }
        else
        {
            NewCall.CallDateTime = date;
        }
    }

    /// <summary>
    /// Caches the inbound call under its brace id, which ProjectCode also keeps. Dictionary.Add
    /// throws if the same id arrives twice before its disconnect.
    /// </summary>
    private void HandleIncomingCall(string row)
    {
        var NewCall = DatabaseWriter.CreateCall();
        NewCall.CallDirection = CallDirection.Incoming;
        GetDateId(row, ref NewCall);
        NewCall.Originator = ParserCommon.FormatGateway(GetValue(row, "IP"));
        NewCall.Terminator = GetValue(row, "CALLED");
        NewCall.CLID = GetValue(row, "CALLER");
        var NewId = CallId(row);
        NewCall.ProjectCode = NewId;
        incomingCallsCache.Add(NewId, NewCall);
    }

    private void HandleOutgoingCall(string row)
    {
        var NewCall = DatabaseWriter.CreateCall();
        NewCall.CallDirection = CallDirection.Outgoing;
        GetDateId(row, ref NewCall);
        var NewId = CallId(row);
        NewCall.ProjectCode = NewId;
        // A leg whose ;CALL_ID differs from its own id is listed under that parent in joinedCalls,
        // which is how the parent's disconnect finds it. A row with no ;CALL_ID gets "-1" from
        // GetValue and is grouped under it.
        if (NewId != GetParentCallID(row))
        {
            List<string> Id;
            if (joinedCalls.TryGetValue(GetParentCallID(row), out Id))
            {
                Id.Add(NewId);
            }
            else
            {
                Id = new List<string>() { NewId };
                joinedCalls.Add(GetParentCallID(row), Id);
            }
        }

        NewCall.Originator = GetValue(row, ";BillAs");
        int iOriginator = int.Parse(NewCall.Originator);
        // A leg billed outside 1300 to 4000 inclusive, such as 1250 or 4001, is not cached, but
        // the joinedCalls link above stays. A missing ;BillAs parses as -1 and is dropped here.
        if (iOriginator < 1300 || iOriginator > 4000) return;
        NewCall.Terminator = ParserCommon.FormatGateway(GetValue(row, "IP"));
        NewCall.Dialnumber = GetValue(row, ";BNumber");

        List<CallItem> Call;
        if (outgoingCallsCache.TryGetValue(NewId, out Call))
        {
            Call.Add(NewCall);
        }
        else
        {
            Call = new List<CallItem>() { NewCall };
            outgoingCallsCache.Add(NewId, Call);
        }
    }

    /// <summary>
    /// Queue legs target the ADDR value and collect in a list per id, so each CALL_INFO row for one
    /// call adds another leg.
    /// </summary>
    private void HandleQueueTransfer(String row)
    {
        var newInternalCall = DatabaseWriter.CreateCall();
        newInternalCall.CallDirection = CallDirection.Internal;
        GetDateId(row, ref newInternalCall);
        newInternalCall.Terminator = GetValue(row, "ADDR");
        string newInternalId = CallId(row);
        newInternalCall.ProjectCode = newInternalId;

        List<CallItem> internalCall;
        if (queueCallsCache.TryGetValue(newInternalId, out internalCall))
        {
            internalCall.Add(newInternalCall);
        }
        else
        {
            internalCall = new List<CallItem>() { newInternalCall };
            queueCallsCache.Add(newInternalId, internalCall);
        }
    }

    /// <summary>
    /// Works like the queue case, but reads ;ADDR so the name only matches at a field start.
    /// </summary>
    private void HandleOperatorTransfer(String row)
    {
        var newInternalCall = DatabaseWriter.CreateCall();
        newInternalCall.CallDirection = CallDirection.Internal;
        GetDateId(row, ref newInternalCall);
        newInternalCall.Terminator = GetValue(row, ";ADDR");
        string newInternalId = CallId(row);
        newInternalCall.ProjectCode = newInternalId;

        List<CallItem> internalCall;
        if (operatorCallsCache.TryGetValue(newInternalId, out internalCall))
        {
            internalCall.Add(newInternalCall);
        }
        else
        {
            internalCall = new List<CallItem>() { newInternalCall };
            operatorCallsCache.Add(newInternalId, internalCall);
        }
    }

    private void HandleDTMFTransfer(String row)
    {
        var newInternalCall = DatabaseWriter.CreateCall();
        newInternalCall.CallDirection = CallDirection.Internal;
        GetDateId(row, ref newInternalCall);
        // Only digits of the ;ADDR target are kept, so a1b2 becomes 12, and a missing field's "-1"
        // becomes 1.
        var terminator = GetValue(row, ";ADDR");
        newInternalCall.Terminator = numb.Replace(terminator, "");
        string newInternalId = CallId(row);
        newInternalCall.ProjectCode = newInternalId;

        List<CallItem> internalCall;
        if (DTMFCallsCache.TryGetValue(newInternalId, out internalCall))
        {
            internalCall.Add(newInternalCall);
        }
        else
        {
            internalCall = new List<CallItem>() { newInternalCall };
            DTMFCallsCache.Add(newInternalId, internalCall);
        }
    }

    /// <summary>
    /// Stores a join marker, recognized later by RawData and given no direction. Its time ends the
    /// ringing of the leg sorted just before it. Only one join fits per id, since Add throws on a
    /// second.
    /// </summary>
    private void HandleJoin(string row)
    {
        var newInternalCall = DatabaseWriter.CreateCall();
        GetDateId(row, ref newInternalCall);
        string newInternalId = CallId(row);
        newInternalCall.RawData = "Join";

        joinedCallsCache.Add(newInternalId, newInternalCall);
    }

    /// <summary>
    /// Reject markers collect in a list per id and are resolved in the disconnect loop.
    /// </summary>
    private void HandleReject(string row)
    {
        var newInternalCall = DatabaseWriter.CreateCall();
        GetDateId(row, ref newInternalCall);
        string newInternalId = CallId(row);
        newInternalCall.RawData = "Reject";
        
        List<CallItem> internalCall;
        if (rejectedCallsCache.TryGetValue(newInternalId, out internalCall))
        {
            internalCall.Add(newInternalCall);
        }
        else
        {
            internalCall = new List<CallItem>() { newInternalCall };
            rejectedCallsCache.Add(newInternalId, internalCall);
        }
    }

    /// <summary>
    /// An id with a cached inbound call gathers every related piece, sorts them and saves the
    /// inbound call plus each leg. Otherwise, an id with a cached outgoing leg is saved on its own,
    /// and an id in neither cache changes nothing.
    /// </summary>
    private void HandleDisconnect(string row)
    {
        CallItem joinedCall;
        // This record only carries the disconnect time and is never saved.
        var call = DatabaseWriter.CreateCall();
        GetDateId(row, ref call);

        CallItem incomingCall;
        List<CallItem> queueCall;
        List<CallItem> operatorCall;
        List<CallItem> DTMFCall;
        var bitrixCalls = new List<CallItem>();

        var Id = CallId(row);
        if (incomingCallsCache.TryGetValue(Id, out incomingCall))
        {
            if (queueCallsCache.TryGetValue(Id, out queueCall))
            {
                bitrixCalls.AddRange(queueCall);
            }

            if (operatorCallsCache.TryGetValue(Id, out operatorCall))
            {
                bitrixCalls.AddRange(operatorCall);
            }

            if (DTMFCallsCache.TryGetValue(Id, out DTMFCall))
            {
                bitrixCalls.AddRange(DTMFCall);
            }

            // Pulls in the outgoing legs linked under this call, plus the first reject cached
            // under each such leg's id.
            if (joinedCalls.ContainsKey(Id))
            {
                for (int i = 0; i < joinedCalls[Id].Count; i++)
                {
                    if (outgoingCallsCache.TryGetValue(joinedCalls[Id][i], out operatorCall))
                    {
                        bitrixCalls.AddRange(operatorCall);
                        List<CallItem> rejectedCall;
                        if (rejectedCallsCache.TryGetValue(joinedCalls[Id][i], out rejectedCall))
                        {
                            bitrixCalls.Add(rejectedCall[0]);
                        }
                    }
                }
            }

            if (joinedCallsCache.TryGetValue(Id, out joinedCall))
            {
                bitrixCalls.Add(joinedCall);
            }

            if (rejectedCallsCache.TryGetValue(Id, out operatorCall))
            {
                bitrixCalls.AddRange(operatorCall);
            }

            if (bitrixCalls.Count > 0)
            {
                // OrderBy keeps equal timestamps in gathering order: queue, operator, DTMF, linked
                // outgoing legs, join, rejects.
                bitrixCalls = bitrixCalls.OrderBy(x => x.CallDateTime).ToList();
            }

            var cause = GetValue(row, "CAUSE");
            // The CAUSE number is cast straight to the enum. The duration first spans from the
            // inbound start to the disconnect and is replaced once legs are known.
            incomingCall.TerminateReason = (EnumTerminateReason)(int.Parse(cause));
            incomingCall.CallDurationSeconds = (int)(call.CallDateTime - incomingCall.CallDateTime).TotalSeconds;
            if (bitrixCalls.Count == 0)
            {
                DatabaseWriter.Save(incomingCall);
            }

            for (int i = 0; i < bitrixCalls.Count; i++)
            {
                if (bitrixCalls[i].RawData != null)
                {
                    if (bitrixCalls[i].RawData.ToString() == "Join")
                    {
                        // A join marks when the previous leg was answered, so the gap becomes that
                        // leg's ring time. A join with no leg before it marks none, and when no leg
                        // is left the inbound record is saved alone. The loop then goes on with the
                        // item that follows the join, now at the same index.
                        if (i > 0)
                        {
                            bitrixCalls[i - 1].RingTimeSeconds = (int)(bitrixCalls[i].CallDateTime - bitrixCalls[i - 1].CallDateTime).TotalSeconds;
                        }
                        bitrixCalls.RemoveAt(i);
                        if (bitrixCalls.Count == 0)
                        {
                            DatabaseWriter.Save(incomingCall);
                        }
                        i--;
                        continue;
                    }

                    if (bitrixCalls[i].RawData.ToString() == "Reject")
                    {
                        // A reject between two outgoing legs makes the later leg take the earlier
                        // one's originator. The "OriginatorOverride " prefix is 19 characters,
                        // which Substring(19) strips again.
                        if (i > 0 && bitrixCalls[i - 1].CallDirection == CallDirection.Outgoing && i + 1 < bitrixCalls.Count && bitrixCalls[i + 1].CallDirection == CallDirection.Outgoing)
                        {
                            bitrixCalls[i + 1].RawData = "OriginatorOverride " + bitrixCalls[i - 1].Originator;
                        }
                        var last = false;
                        if (i == bitrixCalls.Count - 1)
                        {
                            last = true;
                        }
                        // A reject sorted first has no leg before it, and the inbound record keeps
                        // the disconnect's cause.
                        if (i > 0)
                        {
                            bitrixCalls[i - 1].TerminateReason = EnumTerminateReason.NonSelectedUserClearing;
                        }
                        // After RemoveAt, index i already holds the next item, and the code below
                        // continues with it. When no leg is left, the inbound record is saved alone.
                        bitrixCalls.RemoveAt(i);
                        if (last)
                        {
                            if (bitrixCalls.Count == 0)
                            {
                                DatabaseWriter.Save(incomingCall);
                            }
                            break;
                        }
                    }
                }

                if (i == 0)
                {
                    // The inbound call lasts until the first leg starts, and that leg's originator
                    // becomes the number the inbound call reached.
                    incomingCall.CallDurationSeconds = (int)(bitrixCalls[i].CallDateTime - incomingCall.CallDateTime).TotalSeconds;
                    bitrixCalls[i].Originator = incomingCall.Terminator;
                    // When the first leg targets that same number, the wait counts as inbound ring
                    // time and the inbound call runs to the disconnect. It is saved alone, and the
                    // method clears the id and returns.
                    if (bitrixCalls[i].Originator == bitrixCalls[i].Terminator)
                    {
                        incomingCall.RingTimeSeconds = incomingCall.CallDurationSeconds;
                        incomingCall.CallDurationSeconds = (int)(call.CallDateTime - bitrixCalls[i].CallDateTime).TotalSeconds;
                        DatabaseWriter.Save(incomingCall);
                        ClearCache(Id);
                        return;
                    }
                    else
                    {
                        // The inbound record is saved before the legs take incomingCall.ID as
                        // their ParentCallID.
                        DatabaseWriter.Save(incomingCall);
                    }
                }
                else
                {
                    // A leg lasts until the next one starts, for example legs at 10:00:05 and
                    // 10:00:20 give 15 seconds, less the ring time a join gave it.
                    bitrixCalls[i - 1].CallDurationSeconds = (int)(bitrixCalls[i].CallDateTime - bitrixCalls[i - 1].CallDateTime).TotalSeconds - bitrixCalls[i - 1].RingTimeSeconds;
                    // Legs chain, so each one starts from the target of the leg before it.
                    bitrixCalls[i].Originator = bitrixCalls[i - 1].Terminator;
                    // An override replaces the chained originator, and the previous leg's whole
                    // time turns into ring time with zero duration.
                    if (bitrixCalls[i].RawData is { } && bitrixCalls[i].RawData.ToString().Contains("OriginatorOverride"))
                    {
                        bitrixCalls[i].Originator = bitrixCalls[i].RawData.ToString()?.Substring(19);
                        bitrixCalls[i - 1].RingTimeSeconds = bitrixCalls[i - 1].CallDurationSeconds;
                        bitrixCalls[i - 1].CallDurationSeconds = 0;
                    }
                    // A dotted originator comes from an outgoing leg, whose target is taken from
                    // the IP field. This leg then inherits the previous originator, and the
                    // previous leg again counts as ringing only.
                    if (bitrixCalls[i].Originator.Contains(".")) 
                    {
                        bitrixCalls[i].Originator = bitrixCalls[i - 1].Originator;
                        bitrixCalls[i - 1].RingTimeSeconds = bitrixCalls[i - 1].CallDurationSeconds;
                        bitrixCalls[i - 1].CallDurationSeconds = 0;
                    }
                }

                bitrixCalls[i].ParentCallID = incomingCall.ID;
            }
            // Every leg but the last is saved with AuthCode "Saved", the mark ClearCache uses to
            // drop linked outgoing legs.
            for (int i = 0; i< bitrixCalls.Count - 1; i++)
            {
                bitrixCalls[i].AuthCode = "Saved";
                DatabaseWriter.Save(bitrixCalls[i]);
            }

            if (bitrixCalls.Count > 0)
            {
                var bitrixCall = bitrixCalls[bitrixCalls.Count - 1];
                // The last leg runs to the disconnect, less its ring time. An outgoing last leg
                // without ring time from a join keeps all of it as ring time with zero duration.
                bitrixCall.CallDurationSeconds = (int)(call.CallDateTime - bitrixCall.CallDateTime).TotalSeconds - bitrixCall.RingTimeSeconds;
                bitrixCall.AuthCode = "Saved";
                if (bitrixCall.CallDirection == CallDirection.Outgoing & bitrixCall.RingTimeSeconds == 0)
                {
                    bitrixCall.RingTimeSeconds = bitrixCall.CallDurationSeconds;
                    bitrixCall.CallDurationSeconds = 0;
                }

                // Repeats the override, which matters only when the last leg sits at index 0,
                // where the loop's override step does not run.
                if (bitrixCall.RawData is { } && bitrixCall.RawData.ToString().Contains("OriginatorOverride"))
                {
                    bitrixCall.Originator = bitrixCall.RawData.ToString()?.Substring(19);
                }
                DatabaseWriter.Save(bitrixCall);
            }

            // Clearing runs after saving, so ClearCache can recognize saved linked legs by their
            // mark.
            ClearCache(Id);
        }
        else
        {
            if (outgoingCallsCache.TryGetValue(Id, out operatorCall))
            {
                var orphan = false;
                List<CallItem> parentCall = new();
                var parentId = "";
                // Finds the parent that lists this leg. If that parent is not a cached outgoing
                // leg, for instance an inbound call still open, the method returns and leaves this
                // leg for the parent's disconnect to collect.
                if (joinedCalls.Where(x => x.Value.Contains(Id)).ToList().Count > 0)
                {
                    parentId = joinedCalls.Where(x => x.Value.Contains(Id)).Select(x => x.Key).ToList()[0];
                }
                if (parentId != "")
                {
                    if (outgoingCallsCache.TryGetValue(parentId, out parentCall))
                    {
                        orphan = true;
                    }
                    else return;
                }
                var bitrixCall = operatorCall[0];
                if (bitrixCall.AuthCode != null && bitrixCall.AuthCode.Contains("Orphan"))
                {
                    // "Orphan " is 7 characters, so Substring(7) yields the parent's ID that
                    // ClearCache wrote when the parent ended first.
                    bitrixCall.ParentCallID = long.Parse(bitrixCall.AuthCode.Substring(7));
                }
                var cause = GetValue(row, "CAUSE");
                bitrixCall.TerminateReason = (EnumTerminateReason)(int.Parse(cause));
                bitrixCall.CallDurationSeconds = (int)(call.CallDateTime - bitrixCall.CallDateTime).TotalSeconds;
                DatabaseWriter.Save(bitrixCall);
                // A still-open outgoing parent gets this leg's ID as its ParentCallID.
                if (orphan)
                {
                    parentCall[0].ParentCallID = bitrixCall.ID;
                }
                ClearCache(Id);
            }
        }
    }

    /// <summary>
    /// Removes the id from every cache. Linked outgoing legs marked "Saved" are dropped. Unsaved
    /// ones stay and, when this id has a cached outgoing leg, are tagged "Orphan " plus its ID so
    /// their own disconnect can link back.
    /// </summary>
    private void ClearCache(string Id)
    {
        if (incomingCallsCache.ContainsKey(Id))
        {
            incomingCallsCache.Remove(Id);
        }

        if (queueCallsCache.ContainsKey(Id))
        {
            queueCallsCache.Remove(Id);
        }

        if (operatorCallsCache.ContainsKey(Id))
        {
            operatorCallsCache.Remove(Id);
        }

        if (DTMFCallsCache.ContainsKey(Id))
        {
            DTMFCallsCache.Remove(Id);
        }

        if (joinedCalls.ContainsKey(Id))
        {
            for (int i = 0; i < joinedCalls[Id].Count; i++)
            {
                List<CallItem> outgoingCalls;
                if (outgoingCallsCache.TryGetValue(joinedCalls[Id][i], out outgoingCalls))
                {
                    if (outgoingCalls[0].AuthCode == "Saved") // if outgoing call handled
                    {
                        outgoingCallsCache.Remove(joinedCalls[Id][i]);
                    }
                    else
                    {
                        List<CallItem> parentCall;
                        if (outgoingCallsCache.TryGetValue(Id, out parentCall))
                        {
                            outgoingCalls[0].AuthCode = "Orphan " + parentCall[0].ID;
                        }
                    }
                }
            }

            joinedCalls.Remove(Id);
        }

        if (rejectedCallsCache.ContainsKey(Id))
        {
            rejectedCallsCache.Remove(Id);
        }

        if (joinedCallsCache.ContainsKey(Id))
        {
            joinedCallsCache.Remove(Id);
        }

        // This removal comes last, so the Orphan tagging above can still read this id's outgoing
        // leg.
        if (outgoingCallsCache.ContainsKey(Id))
        {
            outgoingCallsCache.Remove(Id);
        }
    }

    /// <summary>
    /// Join rows carry the id as their last space-separated token. Other rows carry it between the
    /// first { and the first }, so ...{a1}... gives a1.
    /// </summary>
    private string CallId(String row)
    {
        if (row.IndexOf("doJoin") != -1)
        {
            return row.Substring(row.LastIndexOf(" ") + 1);
        } 
        return row.Substring(
            row.IndexOf("{") + 1, (
                row.IndexOf("}") - row.IndexOf("{") - 1
            )
        );
    }

    /// <summary>
    /// Returns the text from one character past the pattern's first occurrence up to the next ';',
    /// so pattern CALLED on ;CALLED=123;X gives 123. A missing pattern gives "-1".
    /// </summary>
    private string GetValue(string row, string pattern)
    {
        int firstSymbol = row.IndexOf(pattern);
        if (firstSymbol == -1)
        {
            return "-1";
        }
        int start = firstSymbol + pattern.Length + 1;
        int last = (row.IndexOf(";", firstSymbol + 1) - firstSymbol) - (pattern.Length + 1);
        return row.Substring(start, last);
    }

    private string GetParentCallID(String row)
    {
        return GetValue(row, ";CALL_ID");
    }
}
