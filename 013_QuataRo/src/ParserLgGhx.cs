/*
 * Parses call records from a PBX text stream into CallItem objects and saves each one through
 * DatabaseWriter. ParseRow first checks the row's shape with IsRowRecordValid, then splits it into
 * space-separated tokens and reads fields by token index. The type letter sets direction and
 * parties. Incoming and outgoing calls are cached per formatted trunk in RecordsCache, so a later
 * transfer row on the same trunk takes its parent's orientation and ParentCallID. RecordsCache is
 * created only in OnEquipmentChanged, so that must run before ParseRow reaches the cache.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Tariscope.Parser;

/// <summary>
/// PBX LG GHX-46
/// </summary>
public class ParserLgGhx : ParserTextStream
{
    #region -- Constants --

    private const string PBX_NAME = "LG GHX-46";

    /// <summary>
    /// These are indexes into the array of non-empty tokens, not character columns; index 6, the
    /// dial number, may be absent.
    /// </summary>
    private const int FIELD_EXTENSION = 0;
    private const int FIELD_TRUNK = 1;
    private const int FIELD_DURATION = 2;
    private const int FIELD_TIME = 3;
    private const int FIELD_DATE = 4;
    private const int FIELD_TYPE = 5;
    private const int FIELD_DIALNUMBER = 6;
    #endregion

    /// <summary>
    /// Holds the latest incoming or outgoing call per formatted trunk string; each newer call on a
    /// trunk replaces the older one.
    /// </summary>
    private Dictionary<string, CallItem> RecordsCache;

    #region -- Constructor --

    public ParserLgGhx() : base()
    {
    }

    public ParserLgGhx(string connectionString)
        : base(connectionString)
    {
    }

    public ParserLgGhx(string connectionString, CallsController databaseWriter)
        : base(connectionString, databaseWriter)
    {
    }
    #endregion

    #region -- Public methods --
    public override object CustomCommand(params string[] parameters)
    {
        switch (parameters[0])
        {
            case "EQUIPMENT":
                return PBX_NAME;

            case "PREFERREDSOURCE":
                return "TCP Client";

            default:
                return base.CustomCommand(parameters);
        }
    }

    public override bool IsSupported(PbxParserFeature featureType)
    {
        switch (featureType)
        {
            case PbxParserFeature.SMDR:
            case PbxParserFeature.ConnectionTest:
                return true;

            default:
                return base.IsSupported(featureType);
        }
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets the PBX name of the parser
    /// </summary>
    /// <returns>The PBX name</returns>
    public override string PBXName
    {
        get
        {
            return PBX_NAME;
        }
    }
    #endregion

    #region -- Protected methods --

    /// <summary>
    /// Executed when the instance of the Equipment  property changes. 
    /// </summary>
    protected override void OnEquipmentChanged()
    {
        base.OnEquipmentChanged();

        RecordsCache = new Dictionary<string, CallItem>();
    }

    /// <summary>
    /// Parses the row.
    /// </summary>
    /// <param name="row">The row.</param>
    protected override void ParseRow(string row)
    {
        if (!IsRowRecordValid(row))
        {
            return;
        }

        CallItem call = DatabaseWriter.CreateCall();
        // Splitting on single spaces gives empty strings for runs of spaces; filtering them keeps
        // indexes counting tokens, so "101  05  00:01:10" becomes three fields.
        var fields = row.Split(' ').Where(x => !x.IsNullOrEmpty()).ToArray();

        // The duration token is read as a TimeSpan and truncated to whole seconds, e.g. "00:01:10"
        // gives 70.
        call.CallDurationSeconds = (int)TimeSpan.Parse(fields[FIELD_DURATION]).TotalSeconds;
        // The date token in day/month/two-digit-year form is parsed culture-independently, and the
        // time token is added as an offset from midnight.
        call.CallDateTime = DateTime.ParseExact(fields[FIELD_DATE], "dd/MM/yy", CultureInfo.InvariantCulture) + TimeSpan.Parse(fields[FIELD_TIME]);

        int valueParse;
        // A non-numeric trunk token leaves the trunk empty, and that empty string is still used as
        // the cache key below.
        string trunk = int.TryParse(fields[FIELD_TRUNK], out valueParse) ? ParserCommon.FormatTrunkLeg(valueParse) : string.Empty;

        string dialnumber = string.Empty;
        // Rows with only six tokens carry no number, so dialnumber stays empty.
        if (fields.Count() > FIELD_DIALNUMBER)
        {
            dialnumber = fields[FIELD_DIALNUMBER];
        }

        // The letter is compared case-insensitively; any other letter sets no direction or
        // parties, but the call is still saved.
        switch (fields[FIELD_TYPE].ToUpper())
        {
            case "I":
                call.CallDirection = CallDirection.Incoming;
                call.Originator = trunk;
                call.Terminator = fields[FIELD_EXTENSION];
                call.CLID = dialnumber;
                break;

            case "O":
                call.CallDirection = CallDirection.Outgoing;
                call.Dialnumber = dialnumber;
                call.Originator = fields[FIELD_EXTENSION];
                call.Terminator = trunk;
                break;

            case "T":
                call.CallDirection = CallDirection.Unknown;
                call.RecordType = RecordTypeEnum.Transfer;
                break;
        }

        // A transfer takes its parties from the direction of the call last cached on the same
        // trunk; with no cached call it is saved without parties or parent link.
        if (call.RecordType == RecordTypeEnum.Transfer)
        {
            if (RecordsCache.TryGetValue(trunk, out CallItem parentCall))
            {
                switch (parentCall.CallDirection)
                {
                    case CallDirection.Incoming:
                        call.Originator = trunk;
                        call.Terminator = fields[FIELD_EXTENSION];
                        call.CLID = dialnumber;
                        break;
                    case CallDirection.Outgoing:
                        call.Originator = fields[FIELD_EXTENSION];
                        call.Terminator = trunk;
                        call.Dialnumber = dialnumber;
                        break;
                }

                call.ParentCallID = parentCall.ID;
            }
        }
        else if (call.CallDirection == CallDirection.Incoming || call.CallDirection == CallDirection.Outgoing)
        {
            // The call is cached before Save, so the next transfer row on this trunk finds it.
            RecordsCache[trunk] = call;
        }

        DatabaseWriter.Save(call);
    }
    #endregion

    #region -- Private methods --

    /// <summary>
    /// The row must be non-blank and at least 66 characters long, its first three characters must
    /// be numeric, and it needs ':' at zero-based positions 8 and 17 and '/' at 23.
    /// </summary>
    private static bool IsRowRecordValid(string row)
    {
        if (row.IsNullOrWhitespace())
        {
            return false;
        }

        if (row.Length < 66)
        {
            return false;
        }

        if (!int.TryParse(row.Substring(0, 3), out _))
        {
            return false;
        }

        return ((row.Substring(8, 1) == ":") && (row.Substring(17, 1) == ":") && (row.Substring(23, 1) == "/"));
    }
    #endregion
}
