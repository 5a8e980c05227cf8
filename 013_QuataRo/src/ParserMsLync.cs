/*
 * Turns Lync call detail text rows into saved call records. ParseRow sends rows starting with '#'
 * to header handling, which rebuilds a map from column name to position; every other row is split
 * as CSV, checked against that map and turned into a CallItem. The call's direction comes from
 * which gateway columns are filled, and the direction then decides how the parties are set.
 * OnEquipmentChanged has to run first, because it creates the map and loads the configuration, and
 * data rows that arrive before a valid header are dropped. A non-empty ReferredByUri adds two more
 * records, the pre-transfer call and an internal transfer leg, and links them through
 * ParentCallID.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope;
using QuataRo.Tariscope.DatabaseModel;

public class ParserMsLync : ParserTextStream
{
    /// <summary>
    /// PBXName returns this value.
    /// </summary>
    private const string PBX_NAME = "Microsoft Lync 2013";

    /// <summary>
    /// CustomCommand returns this list for the "EQUIPMENT" command.
    /// </summary>
    private const string PBX_EQUIPMENT = "Microsoft Lync 2010, Microsoft Lync 2013";

    /// <summary>
    /// Null until OnEquipmentChanged loads it; TrimUserIdentifier and the transfer handling both
    /// read it.
    /// </summary>
    private MsLyncParserConfiguration _cdrFormat;

    /// <summary>
    /// Column name to zero-based column index, taken from the most recent valid header row; it
    /// stays empty until such a row arrives, and data rows are rejected while it is empty.
    /// </summary>
    private Dictionary<string, int> _recordHeaders;

    public ParserMsLync()
    {
    }

    public ParserMsLync(string connectionString) : base(connectionString)
    {
    }

    public ParserMsLync(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter)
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
                return PBX_EQUIPMENT;
            case "PREFERREDSOURCE":
                return "Microsoft Lync";
        }
        return base.CustomCommand(parameters);
    }

    public override bool IsSupported(PbxParserFeature featureType)
    {
        switch (featureType)
        {
            case PbxParserFeature.CallListIntegration:
                return true;
            case PbxParserFeature.CallTimestampDeviationInSeconds:
                return true;
            case PbxParserFeature.EmbeddedCallLists:
                return true;

            default:
                return base.IsSupported(featureType);
        }
    }

    public override string PBXName
    {
        get
        {
            return PBX_NAME;
        }
    }

    protected override void OnEquipmentChanged()
    {
        base.OnEquipmentChanged();

        this._recordHeaders = new Dictionary<string, int>();
        // Defaults passed to ReadCdrFormat: bare user names, and transfers charged to the party
        // who started them.
        this._cdrFormat = ReadCdrFormat<MsLyncParserConfiguration>(new MsLyncParserConfiguration
        {
            UseFullUri = false,
            ChargeTransfersToInitiator = true
        });
    }

    protected override void ParseRow(string row)
    {
        // A leading '#' marks a header row that defines the column layout for the data rows after
        // it.
        if (row.StartsWith("#"))
        {
            this.HandleHeaderRecord(row);
        }
        else
        {
            this.HandleCdrRecord(row);
        }
    }

    /// <summary>
    /// A header row that lacks any of the four required column names is ignored, and the previous
    /// column map stays in use.
    /// </summary>
    private void HandleHeaderRecord(string record)
    {
        if (!IsHeaderRecordValid(record))
        {
            return;
        }

        // Substring(1) drops the '#', so the first column name maps to index 0; for example
        // "#SessionIdTime,SessionIdSeq" maps SessionIdTime to 0 and SessionIdSeq to 1.
        var fields = record.Substring(1).CsvSplit(',').ToList();
        // Clearing first stops columns from an older header from surviving. A duplicate column
        // name makes Dictionary.Add throw.
        this._recordHeaders.Clear();
        for (int i = 0; i < fields.Count; i++)
        {
            this._recordHeaders.Add(fields[i], i);
        }
    }

    private void HandleCdrRecord(string record)
    {
        // Rows that fail validation are dropped without a record or a log entry.
        var fields = record.CsvSplit(',').ToList();
        if (this.IsCdrRecordValid(fields))
        {
            this.ParseRecord(fields);
        }
    }

    /// <summary>
    /// The order matters: the time is set first, the direction is set before the parties because
    /// UpdateCallParties switches on it, and transfer handling runs after the parties because it
    /// copies them and may replace Originator. The call is saved last so that it carries
    /// ParentCallID.
    /// </summary>
    private void ParseRecord(IList<string> fields)
    {
        CallItem call = this.DatabaseWriter.CreateCall();
        this.UpdateCallTime(call, fields);
        call.CallDirection = GetCallDirection(fields);

        this.UpdateCallParties(call, fields);

        this.ProcessReferredByTransfer(fields, call);

        DatabaseWriter.Save(call);
    }

    private void ProcessReferredByTransfer(IList<string> fields, CallItem newCall)
    {
        // Headers without this column, or rows where it is blank, produce only the single plain
        // call record.
        const string referredByUri = MsLyncField.ReferredByUri;
        if (!this._recordHeaders.ContainsKey(referredByUri))
        {
            return;
        }

        var referringParty = fields[this._recordHeaders[referredByUri]];
        if (String.IsNullOrWhiteSpace(referringParty))
        {
            return;
        }

        // Record the original call pre-transfer.
        CallItem originalCall = DatabaseWriter.CreateCall();
        // The original call copies the new call's time, direction, auxiliary parties, terminator,
        // CLID and dialled number, but takes the referring party as its originator and gets no
        // duration.
        originalCall.CallDateTime = newCall.CallDateTime;
        originalCall.CallDirection = newCall.CallDirection;
        originalCall.Originator = ParserCommon.FormatUser(this.TrimUserIdentifier(referringParty));
        originalCall.OriginatorAux = newCall.OriginatorAux;
        originalCall.Terminator = newCall.Terminator;
        originalCall.TerminatorAux = newCall.TerminatorAux;
        originalCall.CLID = newCall.CLID;
        originalCall.Dialnumber = newCall.Dialnumber;

        // The original call is saved before its ID is copied into the ParentCallID of the new call
        // and of the transfer leg.
        DatabaseWriter.Save(originalCall);

        // Reference the new call to the original.
        newCall.ParentCallID = originalCall.ID;

        // The transfer leg is an internal call from the referring party to the new call's
        // originator, with the same start time and duration as the new call.
        CallItem transferCall = DatabaseWriter.CreateCall();
        transferCall.CallDateTime = newCall.CallDateTime;
        transferCall.CallDirection = CallDirection.Internal;
        transferCall.CallDurationSeconds = newCall.CallDurationSeconds;
        transferCall.Originator = ParserCommon.FormatUser(this.TrimUserIdentifier(referringParty));
        transferCall.OriginatorAux = newCall.OriginatorAux;
        // This reads newCall.Originator before the optional replacement below, so the leg ends at
        // the party that actually received the transfer.
        transferCall.Terminator = newCall.Originator;
        transferCall.TerminatorAux = newCall.TerminatorAux;
        transferCall.ParentCallID = originalCall.ID;

        DatabaseWriter.Save(transferCall);

        // When this option is on, the new call's originator becomes the referring party, so the
        // transferred call is charged to the person who started the transfer.
        if (this._cdrFormat.ChargeTransfersToInitiator)
        {
          newCall.Originator = originalCall.Originator;
        }
    }

    private void UpdateCallTime(CallItem newCall, IList<string> fields)
    {
        // NOTE: we're using the SessionID time as the start time of the call.
        DateTime startTime = DateTime.Parse(fields[_recordHeaders[MsLyncField.SessionIdTime]], CultureInfo.InvariantCulture);
        // Both columns use invariant-culture parsing, which IsCdrRecordValid has already checked.
        DateTime endTime = DateTime.Parse(fields[_recordHeaders[MsLyncField.SessionEndTime]], CultureInfo.InvariantCulture);
        newCall.CallDateTime = startTime;
        // The cast truncates fractional seconds, so 10:00:00 to 10:02:30.9 gives 150 seconds. An
        // end time before the start gives a negative value.
        newCall.CallDurationSeconds = (int)(endTime - startTime).TotalSeconds;
    }

    private void UpdateCallParties(CallItem call, IList<string> fields)
    {
        var fromUser = fields[this._recordHeaders[MsLyncField.FromUser]];
        var toUser = fields[this._recordHeaders[MsLyncField.ToUser]];
        var fromGateway = fields[this._recordHeaders[MsLyncField.FromGatewayName]];
        var toGateway = fields[this._recordHeaders[MsLyncField.ToGatewayName]];
        var fromNumber = fields[this._recordHeaders[MsLyncField.FromNumber]];
        var toNumber = fields[this._recordHeaders[MsLyncField.ToNumber]];

        // External sides are named by their gateway and internal sides by their trimmed user URI;
        // the raw URIs go to the Aux fields. A Transit call touches no user columns.
        switch (call.CallDirection)
        {
            case CallDirection.Incoming:
                call.Originator = ParserCommon.FormatGateway(fromGateway);
                call.Terminator = ParserCommon.FormatUser(this.TrimUserIdentifier(toUser));
                call.CLID = fromNumber;
                break;

            case CallDirection.Internal:
                call.Originator = ParserCommon.FormatUser(this.TrimUserIdentifier(fromUser));
                call.OriginatorAux = fromUser;
                call.Terminator = ParserCommon.FormatUser(this.TrimUserIdentifier(toUser));
                call.TerminatorAux = toUser;
                break;

            case CallDirection.Outgoing:
                call.Originator = ParserCommon.FormatUser(this.TrimUserIdentifier(fromUser));
                call.OriginatorAux = fromUser;
                call.Terminator = ParserCommon.FormatGateway(toGateway);
                call.TerminatorAux = toUser;
                call.Dialnumber = toNumber;
                break;

            case CallDirection.Transit:
                call.Originator = ParserCommon.FormatGateway(fromGateway);
                call.CLID = fromNumber;
                call.Terminator = ParserCommon.FormatGateway(toGateway);
                call.Dialnumber = toNumber;
                break;
        }
    }

    /// <summary>
    /// The direction depends only on which gateway columns are non-empty: neither gives Internal,
    /// only FromGateway gives Incoming, only ToGateway gives Outgoing, and both give Transit.
    /// </summary>
    private CallDirection GetCallDirection(IList<string> fields)
    {
        var fromGateway = fields[this._recordHeaders[MsLyncField.FromGatewayName]];
        var toGateway = fields[this._recordHeaders[MsLyncField.ToGatewayName]];

        if (string.IsNullOrEmpty(fromGateway) && string.IsNullOrEmpty(toGateway))
        {
            return CallDirection.Internal;
        }
        else if (!string.IsNullOrEmpty(fromGateway) && string.IsNullOrEmpty(toGateway))
        {
            return CallDirection.Incoming;
        }
        else if (string.IsNullOrEmpty(fromGateway) && !string.IsNullOrEmpty(toGateway))
        {
            return CallDirection.Outgoing;
        }

        return CallDirection.Transit;
    }

    private static bool IsHeaderRecordValid(string record)
    {
        // Should contain the minimum number of fields we need to parse the records.
        return (record.Contains(MsLyncField.SessionIdTime) && record.Contains(MsLyncField.SessionIdSeq) &&
            record.Contains(MsLyncField.FromUser) && record.Contains(MsLyncField.ToGatewayName));
    }

    /// <summary>
    /// A data row is accepted only when a header has been read, the row has at least as many
    /// columns as the header, and both time columns parse under the invariant culture.
    /// </summary>
    private bool IsCdrRecordValid(IList<string> fields)
    {
        if (!this._recordHeaders.Any())
        {
            return false;
        }

        // A row with fewer columns than the header is a broken record.
        if (fields.Count < this._recordHeaders.Count)
        {
            return false;
        }

        DateTime dateTime;
        if (!DateTime.TryParse(fields[this._recordHeaders[MsLyncField.SessionIdTime]], CultureInfo.InvariantCulture, DateTimeStyles.None, out dateTime))
        {
            return false;
        }

        // Check we can parse this, and assume if we can't, it's either a broken record or a format we don't know how to handle.
        if (!DateTime.TryParse(fields[this._recordHeaders[MsLyncField.SessionEndTime]], CultureInfo.InvariantCulture, DateTimeStyles.None, out dateTime))
        {
            return false;
        }

        return true;
    }

    /// <summary>
    /// Without UseFullUri the text is cut at its first '@' and then at its first ';', which keeps
    /// only the user part. With UseFullUri the part before '@' (taken after cutting at ';') is
    /// joined again with '@' to the text after '@' up to the next ';', which keeps the domain but
    /// drops the parameters.
    /// </summary>
    internal string TrimUserIdentifier(string number)
    {
        // Internal numbers are in the form sip:firstname.lastname@domain.example;user=phone, strip the domain and the parameters.
        if (_cdrFormat.UseFullUri)
        {
            return number.SubstringUntil(";").SubstringUntil("@") + "@" + number.SubstringFrom("@").SubstringUntil(";");
        }
        else
        {
            return number.SubstringUntil("@").SubstringUntil(";");
        }
    }
}
