/*
 * Turns fixed-column Samsung CDR rows into call records and links the legs of transferred calls to
 * earlier ones. ParseRow validates a row, retrying once after CastToCorrectFormat strips a leading
 * call index, reads the columns and passes the call to SaveCall. Direction and record type come
 * from the code in columns 43–44, and a parent is resolved by call index or by external party
 * number. RecordsCache is shared by these steps: SaveCall fills it and the UpdateParentId
 * overloads read and prune it, so links only form when rows arrive in log order.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Parser.Samsung.Equipment2;
using QuataRo.Tariscope.Common;

public class ParserSamsung:ParserTextStream{

    private const string PBX_NAME = "Samsung iDSC500/OfficeServ";
    private SamsungParserConfiguration CDRFormat;
    /// <summary>
    /// Because ^ is not multiline, this matches only at the row start: the leading token, one
    /// space, and any non-space run right after it. For "  12 0201…", \W* backtracks to one space,
    /// so the match is "  12".
    /// </summary>
    private const string RegexPatternCallIndex = @"(^\W*|^\S+) \S*";
    private readonly Regex _regexGetCallIndex = new Regex(RegexPatternCallIndex, RegexOptions.Compiled);
    /// <summary>
    /// Keys are either a call index (CIndex) or an external party number; values are the earlier
    /// leg that later rows link to.
    /// </summary>
    private readonly Dictionary<string, ExtendedSamsungCallItem> RecordsCache = new Dictionary<string, ExtendedSamsungCallItem>();
    private DateTime? ForceYear = null; //Так как год в логе не указывается - он равен текущему. Но можно запарсить ПБХный лог, установив ForceYear, например, на 2016.
    
    public ParserSamsung() { }

    public ParserSamsung(string connectionString) : base(connectionString) { }

    public ParserSamsung(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }
    
    /// <summary>
    /// parameters[0] selects the command; SETYEAR reads parameters[1] with Convert.ToInt32, which
    /// throws on a non-numeric year, and only the Year of ForceYear is used later.
    /// </summary>
    public override object CustomCommand(string[] parameters) {
        switch (parameters[0]) {
            case "EQUIPMENT": return PBX_NAME;
            case "PREFERREDSOURCE": return "TCP Client";
            case "SETYEAR": ForceYear = new DateTime(Convert.ToInt32(parameters[1]), 1, 1); return string.Empty;
            default: return base.CustomCommand(parameters);
        }
    }

    public override bool IsSupported(PbxParserFeature featureType) {
        switch (featureType) {
            case PbxParserFeature.PreferredDataSource: return true;
            case PbxParserFeature.ServerSetup: return true;
            case PbxParserFeature.MaxCustomCommands: return true;
            case PbxParserFeature.SetupDataKeyfield: return true;
        }

        return base.IsSupported(featureType);
    }

    public override string PBXName { get { return PBX_NAME; } }

    protected override void OnEquipmentChanged() {
        base.OnEquipmentChanged();
        // ParseRow dereferences CDRFormat.TrunksPattern, so this must run before the first row;
        // "7*" is the starting configuration handed to ReadCdrFormat.
        CDRFormat = ReadCdrFormat(new SamsungParserConfiguration() {TrunksPattern = "7*"});
    }

    protected override void ParseRow(string row)
    {
        // Stays empty for rows that validate as they are; it is set only on rows that needed the
        // leading index removed, and is empty there too if the regex finds no match.
        string cIndex = string.Empty;
        if (!IsRowValid(row))
        {
            // A row that still fails after the index is stripped is dropped without saving
            // anything.
            row = CastToCorrectFormat(row,out cIndex);
            if (!IsRowValid(row))
            {
                return;
            }
        }

        var call = new ExtendedSamsungCallItem(DatabaseWriter.CreateCall());
        call.CIndex = cIndex;
        call.RecordType = RecordTypeEnum.Regular;

        // Fixed layout: from 4–7, auth code 9–12, to 14–17, "MM/dd HH:mm:ss" 19–32, duration
        // "hh:mm:ss" 34–41, record code 43–44, dialled digits from 46.
        string fromPart = row.Substring(4, 4).Trim().Replace("#", string.Empty);
        call.AuthCode = row.Substring(9, 4).Trim();
        string toPart = row.Substring(14, 4).Trim();
        string recordType = row.Substring(43, 2).Trim().ToUpper();
        // FG must be set before the next call, which picks ring time or duration from it.
        call.FG = recordType;
        SetDateTimeAndDuration(row.Substring(19, 14), row.Substring(34, 8), call);
       
        // IsRowValid guarantees at least 50 characters, so this never starts past the end.
        string shuffleDigits = row.Substring(46);
        if (shuffleDigits.Length > 18)
        {
            shuffleDigits = shuffleDigits.Substring(0, 18);
        }
        call.Dialnumber = shuffleDigits.Replace("#", string.Empty).Replace("*", string.Empty).Trim();

        // Rows shorter than 87 characters carry no CLID, since IsRowValid only requires 50.
        string clid = row.Length > 87 ? row.Substring(87) : string.Empty;
        if (clid.Length > 15)
        {
            clid = clid.Substring(0, 15);
        }
        call.CLID = clid.Trim();
        
        // Rows with DI, DO, DE or any unlisted code end here and are not saved.
        if (!UpdateCallDirection(recordType, call))
        {
            return;
        }

        // With the default "7*" pattern, a to-field of "701" becomes FormatTrunkLeg(701); a
        // pattern match that is not numeric is kept as text.
        if (toPart.IsLike(CDRFormat.TrunksPattern) && int.TryParse(toPart, out int result))
        {
            toPart = ParserCommon.FormatTrunkLeg(result);
        }

        // An empty to-field is recorded as trunk leg 0.
        if (string.IsNullOrEmpty(toPart))
        {
            toPart = ParserCommon.FormatTrunkLeg(0);
        }
        
        if (fromPart.IsLike(CDRFormat.TrunksPattern) && int.TryParse(fromPart, out int parsePart))
        {
            fromPart = ParserCommon.FormatTrunkLeg(parsePart);
        }
        
        // Indexed rows link by CIndex before parties are assigned, because UpdateParentId may copy
        // the cached call's direction onto an Unknown call, and that direction decides the swap
        // below.
        if (cIndex != string.Empty)
        {
            UpdateParentId(call);
        }

        // For incoming calls the to-field is the originating side, so the two fields are swapped.
        if (call.CallDirection == CallDirection.Incoming)
        {
            call.Originator = toPart;
            call.Terminator = fromPart;
        }
        else
        {
            call.Originator = fromPart;
            call.Terminator = toPart;
        }

        // Unindexed rows are linked by party number, so this must follow the Originator/Terminator
        // assignment.
        if (cIndex == string.Empty)
        {
            UpdateParentId(recordType,call);
        }


        // Applied after linking, so it also overrides a direction inherited from a parent.
        if ((ParserCommon.IsExternal(call.Originator) && ParserCommon.IsExternal(call.Terminator)))
        {
            call.CallDirection = CallDirection.Transit;
        }

        SaveCall(call);
    }

    /// <summary>
    /// "03/15 14:05:30" becomes 15 March 14:05:30 of ForceYear's year or the current year;
    /// "00:01:05" gives 65 seconds. For A, T, IR and IA those seconds are stored as ring time, not
    /// duration.
    /// </summary>
    private void SetDateTimeAndDuration(string dateTime, string duration,ExtendedSamsungCallItem call)
    {
        var parseYear = ForceYear ?? DateTime.Now.Date;
        call.CallDateTime = new DateTime(parseYear.Year, int.Parse(dateTime.Substring(0, 2)), int.Parse(dateTime.Substring(3, 2))) + TimeSpan.Parse(dateTime.Substring(6, 8));
        int seconds = (int)TimeSpan.Parse(duration.Substring(0, 8)).TotalSeconds;
        if (call.FG == "A" || call.FG == "T" || call.FG == "IR" || call.FG == "IA")
        {
            call.RingTimeSeconds = seconds;
        }
        else
        {
            call.CallDurationSeconds = seconds;
        }
    }

    /// <summary>
    /// Unlinked OT/IT rows without an index are saved with Save and cached by external party.
    /// Indexed rows are cached, and saved unless they are IR or IA, which exist only to feed later
    /// legs. All else goes to SaveAsync.
    /// </summary>
    private void SaveCall(ExtendedSamsungCallItem call)
    {
        
        if (((call.FG == RecordTypeSamsung.OutgoingTransfer) || (call.FG == RecordTypeSamsung.IncomingTransfer)) && (call.ParentCallID == null && call.CIndex == string.Empty))
        {
            DatabaseWriter.Save(call);
            UpdateRecordsCache(call);
            return;
        }
        if (call.CIndex != string.Empty)
        {
            if (!((call.FG == RecordTypeSamsung.IncomingRelocate)||(call.FG == RecordTypeSamsung.IncomingAnswered)))
            {
                DatabaseWriter.Save(call);
            }
            UpdateRecordsCache(call);
            return;
        }

        DatabaseWriter.SaveAsync(call);
    }
        
    /// <summary>
    /// Checks length and the separators of the date/time ('/' at 21, ':' at 27) and duration (':'
    /// at 39) columns.
    /// </summary>
    private static bool IsRowValid(string row)
    {
        if (row.Length < 50) { return false; }
        if (row.Substring(21, 1) != "/") { return false; }
        if (row.Substring(27, 1) != ":") { return false; }
        if (row.Substring(39, 1) != ":") { return false; }
        return true;
    }

    private string CastToCorrectFormat(string row, out string cIndex)
    {
        cIndex = _regexGetCallIndex.Match(row).ToString().Trim();
        // Replacing the match with one space shifts the rest left, e.g. "  12 0201…" becomes "
        // 0201…".
        return _regexGetCallIndex.Replace(row," ");
    }

    /// <summary>
    /// Indexed calls are cached by CIndex only for transfer, relocate or answered codes: the first
    /// one is stored, and an IR/IA entry is replaced outright. Any other cached entry keeps its
    /// identity but takes the new code and direction, becoming Transit if the direction changed.
    /// Unindexed calls are cached under each external party, so one call may hold two keys.
    /// </summary>
    private void UpdateRecordsCache(ExtendedSamsungCallItem NewCall) {
        if (NewCall.CIndex != string.Empty)
        {
            if (!IsRecordTypeAvailableToUpdateCashe(NewCall.FG))
            {
                return;
            }
            if (!RecordsCache.TryGetValue(NewCall.CIndex, out var oldCall))
            {
                RecordsCache[NewCall.CIndex] = NewCall;
                return;
            }
            if ((oldCall.FG == RecordTypeSamsung.IncomingRelocate) ||
                (oldCall.FG == RecordTypeSamsung.IncomingAnswered))
            {
                RecordsCache[NewCall.CIndex] = NewCall;
                return;
            }

            oldCall.FG = NewCall.FG;
            if (oldCall.CallDirection != NewCall.CallDirection)
            {
                oldCall.CallType = EnumCallType.Transit;
            }
            oldCall.CallDirection = NewCall.CallDirection;
            RecordsCache[oldCall.CIndex] = oldCall;
            return;
        }

        if (ParserCommon.IsExternal(NewCall.Originator))
        {
            RecordsCache[NewCall.Originator] = NewCall;
        }

        if (ParserCommon.IsExternal(NewCall.Terminator))
        {
            RecordsCache[NewCall.Terminator] = NewCall;
        }
    }

    private static bool IsRecordTypeAvailableToUpdateCashe(string RecType)
    {
        switch (RecType)
        {
            case RecordTypeSamsung.IncomingRelocate:
            case RecordTypeSamsung.IncomingAnswered:
            case RecordTypeSamsung.IncomingTransfer:
            case RecordTypeSamsung.IteratedTransfer:
            case RecordTypeSamsung.OutgoingTransfer:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// For OT, IT and TT a cached call under an external originator or terminator becomes the
    /// parent; the terminator wins if both match, and entries stay cached. Otherwise a regular
    /// incoming call or a T row that finds its party cached is linked, that entry is removed, and a
    /// T row also takes the parent's direction.
    /// </summary>
    private void UpdateParentId(string RecType,CallItem NewCall)
    {
        if (RecType == RecordTypeSamsung.OutgoingTransfer||        
            RecType == RecordTypeSamsung.IncomingTransfer ||
            RecType == RecordTypeSamsung.IteratedTransfer )
        {
            if ((ParserCommon.IsExternal(NewCall.Originator)) && (RecordsCache.TryGetValue(NewCall.Originator, out var Parent)))
            {
                NewCall.ParentCallID = Parent.ID;
            }
            if ((ParserCommon.IsExternal(NewCall.Terminator)) && (RecordsCache.TryGetValue(NewCall.Terminator, out var PrimaryCall)))
            {
                NewCall.ParentCallID = PrimaryCall.ID;
                return;
            }
        }
        else
        {
            if ( NewCall.RecordType == RecordTypeEnum.Regular && NewCall.CallDirection == CallDirection.Incoming && RecordsCache.TryGetValue(NewCall.Originator, out var oldcall))
            {
                NewCall.ParentCallID = oldcall.ID;
                NewCall.RecordType = RecordTypeEnum.Transfer;
                RecordsCache.Remove(NewCall.Originator);
                return;
            }
            if (RecType == RecordTypeSamsung.Transfer && RecordsCache.TryGetValue(NewCall.Terminator,out var readCall))
            {
                ExtendedSamsungCallItem FirstLine = readCall;
                NewCall.ParentCallID = FirstLine.ID;
                NewCall.CallDirection = FirstLine.CallDirection;
                RecordsCache.Remove(NewCall.Terminator);
                return; 
            }
        }
        return;
    }

    /// <summary>
    /// Leaves an existing parent untouched. An Unknown direction is taken from the cached call. A
    /// cached IR gives no link, and a cached IA gives only its ring time. I, T, A and O close the
    /// chain by linking and removing the entry; other codes link and keep it.
    /// </summary>
    private void UpdateParentId(ExtendedSamsungCallItem NewCall)
    {
        if (RecordsCache.TryGetValue(NewCall.CIndex, out var OldCall))
        {
            if (NewCall.ParentCallID != null)
            {
                return;
            }
            if (NewCall.CallDirection == CallDirection.Unknown)
            {
                NewCall.CallDirection = OldCall.CallDirection;
            }
            if (OldCall.FG == RecordTypeSamsung.IncomingRelocate)
            {
                return;
            }
            if (OldCall.FG == RecordTypeSamsung.IncomingAnswered)
            {
                NewCall.RingTimeSeconds = OldCall.RingTimeSeconds;
                return;
            }
            if (IsRecordTypeLatestInChain(NewCall.FG))
            {
                NewCall.ParentCallID = OldCall.ID;
                RecordsCache.Remove(OldCall.CIndex);
                return;
            }
            NewCall.ParentCallID = OldCall.ID;
        }
    }

    /// <summary>
    /// Codes that end an indexed chain, so their cache entry is dropped once linked.
    /// </summary>
    private bool IsRecordTypeLatestInChain(string RecType)
    {
        switch (RecType)
        {
            case RecordTypeSamsung.Incoming:
            case RecordTypeSamsung.Transfer:
            case RecordTypeSamsung.AbandonedCall:
            case RecordTypeSamsung.Outgoing:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Sets direction and, for transfer or abandoned codes, record type and terminate reason;
    /// returns false for DI, DO, DE and any unlisted code, which makes ParseRow discard the row.
    /// </summary>
    private static bool UpdateCallDirection(string RecType, CallItem NewCall)
    {
        switch (RecType)
        {
            case RecordTypeSamsung.IncomingRelocate:
            {
                NewCall.CallDirection = CallDirection.Incoming;
                break;
            }
            case RecordTypeSamsung.Incoming:
            {
                NewCall.CallDirection = CallDirection.Incoming;
                break;
            }
            case RecordTypeSamsung.Outgoing:
            {
                NewCall.CallDirection = CallDirection.Outgoing;
                break;
            }
            case RecordTypeSamsung.OutgoingTransfer:
            {
                NewCall.RecordType = RecordTypeEnum.Transfer;
                NewCall.CallDirection = CallDirection.Outgoing;
                break;
            }
            case RecordTypeSamsung.IncomingAnswered:
            {
                NewCall.CallDirection = CallDirection.Incoming;
                break;
            }
            case RecordTypeSamsung.IncomingTransfer:
            {
                NewCall.CallDirection = CallDirection.Incoming;
                NewCall.RecordType = RecordTypeEnum.Transfer;
                break;
            }
            case RecordTypeSamsung.Transfer:
            {
                NewCall.CallDirection = CallDirection.Unknown;
                NewCall.RecordType = RecordTypeEnum.Transfer;
                NewCall.TerminateReason = EnumTerminateReason.CallRejected;
                break;
            }
            case RecordTypeSamsung.IteratedTransfer:
            {
                NewCall.CallDirection = CallDirection.Unknown;
                NewCall.RecordType = RecordTypeEnum.Transfer;
                break;
            }
            case RecordTypeSamsung.AbandonedCall:
            {
                NewCall.CallDirection = CallDirection.Unknown;
                NewCall.RecordType = RecordTypeEnum.NotAnswered;
                NewCall.TerminateReason=EnumTerminateReason.CallRejected;
                break;
            }
            case "C":
            {
                NewCall.CallDirection = CallDirection.Outgoing;
                NewCall.RecordType = RecordTypeEnum.Transfer;
                break;
            }
            case "IC":
            {
                NewCall.CallDirection = CallDirection.Internal;
                break;
            }
            case "FO":
            {
                NewCall.CallDirection = CallDirection.Outgoing;
                break;
            }
            case "FI":
            {
                NewCall.CallDirection = CallDirection.Outgoing;
                break;
            }

            case "DI":
            {
                return false;
            }
            case "DO":
            {
                return false;
            }
            case "DE":
            {
                return false;
            }
            default:
            {
                return false;
            }
        }
        return true;
    }

}
