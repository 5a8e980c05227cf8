/*
 * Parses fixed-width call records from a PBX text stream into CallItem objects and saves each
 * through DatabaseWriter. OnEquipmentChanged loads configuration via ReadCdrFormat. GetDialnumber
 * reads its SeparatedNumbersTrunks list for outgoing calls, so the configuration must be loaded
 * before such rows arrive. ParseRow strips leading padding and checks the exact layout with
 * IsRowValid. It then reads date, time, duration, type, numbers and trunk from fixed columns and
 * maps the type code to a call direction.
 */
using System;
using System.Linq;

using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Parser.Parsers.MD110;

/// <summary>
/// Class ParserMD110
/// </summary>
public class ParserMD110 : ParserTextStream
{
    #region -- Constructor --
    private const string PBX_NAME = "Ericsson MD110";
    /// <summary>
    /// Set in OnEquipmentChanged; GetDialnumber dereferences it for every outgoing call.
    /// </summary>
    public MD110Configuration configuration;

    public ParserMD110() : base()
    {
    }

    public ParserMD110(string connectionString)
        : base(connectionString)
    {
    }

    public ParserMD110(string connectionString, CallsController databaseWriter)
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
                return "Aastra Ericsson MD110";

            case "PREFERREDSOURCE":
                return "Serial port";

            // Returns the current local time rather than a year value.
            case "SETYEAR":
                return DateTime.Now;

            default:
                return base.CustomCommand(parameters);
        }
    }

    public override bool IsSupported(PbxParserFeature featureType)
    {
        switch (featureType)
        {
            case PbxParserFeature.SMDR:
            case PbxParserFeature.CostFromTariff:
            case PbxParserFeature.ConnectionTest:
            case PbxParserFeature.SyncClock:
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
        this.configuration = this.ReadCdrFormat(new MD110Configuration());
    }

    /// <summary>
    /// Parses the row.
    /// </summary>
    /// <param name="row">The row.</param>
    protected override void ParseRow(string row)
    {
        // Leading spaces and NUL characters are removed before validation, so padding does not
        // count toward the required length of 105.
        row = row.TrimStart(' ', '\0');

        if (!IsRowValid(row))
        {
            return;
        }

        CallItem call = DatabaseWriter.CreateCall();

        // The record carries month and day only, so the year is the current one, or the previous
        // one for a date still ahead.
        DateTime fecha = new DateTime(DateTime.Now.Year, int.Parse(row.Substring(0, 2)), int.Parse(row.Substring(2, 2)));
        // A month and day later than today are taken as last year's.
        if (fecha > DateTime.Today) fecha = fecha.AddYears(-1);
        // The record holds hour and minute only, so seconds are always zero.
        TimeSpan hora = new TimeSpan(int.Parse(row.Substring(4, 2)), int.Parse(row.Substring(6, 2)), 0);
        call.CallDateTime = fecha + hora;

        string duracion = row.Substring(9, 5).Trim();
        // A five-character duration is read as H MM SS, e.g. "10230" gives 3600 + 120 + 30 = 3750.
        // A shorter value is taken as plain seconds, e.g. "45" gives 45.
        if (duracion.Length == 5)
        {
            call.CallDurationSeconds = int.Parse(duracion.Substring(0, 1)) * 3600 + int.Parse(duracion.Substring(1, 2)) * 60 + int.Parse(duracion.Substring(3, 2));
        }
        else
        {
            call.CallDurationSeconds = int.Parse(duracion);
        }

        string tipo = row.Substring(19, 2).Trim();
        string extension = row.Substring(23, 5).Trim();
        string numeroLlamado = row.Substring(34, 20).Trim();
        string numeroMarcado = row.Substring(55, 12).Trim();
        // The trunk runs from column 99 to the end of the 105-character row, so it has at most six
        // characters.
        string tronco = row.Substring(99).Trim();

        // An empty trunk stays empty; a non-empty one must be an integer, or int.Parse throws.
        if (tronco.IsNotEmpty())
        {
            tronco = ParserCommon.FormatTrunkLeg(int.Parse(tronco));
        }

        // "J" and "NJ" are internal and "I" is incoming. Every other code, including an empty one,
        // is treated as outgoing.
        switch (tipo)
        {
            case "J":
            case "NJ":
                call.CallDirection = CallDirection.Internal;
                call.Originator = numeroMarcado;
                call.Terminator = numeroLlamado;

                break;

            case "I":
                call.CallDirection = CallDirection.Incoming;
                // An incoming call with no trunk gets the fixed originator "L000000".
                call.Originator = tronco == "" ? "L000000" : tronco;
                call.Terminator = numeroLlamado;
                call.CLID = numeroMarcado;
                break;

            default:
                call.CallDirection = CallDirection.Outgoing;
                call.Originator = numeroMarcado;
                call.Terminator = tronco;
                call.Dialnumber = GetDialnumber(tronco, numeroLlamado, extension);
                break;
        }

        DatabaseWriter.Save(call);
    }
    #endregion

    #region -- Private methods --

    /// <summary>
    /// The first eight characters must be numeric because ParseRow reads month, day, hour and
    /// minute from them. Position 8 must be blank, and positions 9 to 12 must be numeric.
    /// </summary>
    private static bool IsRowValid(string row)
    {
        if (row.Length != 105)
        {
            return false;
        }

        if (!int.TryParse(row.Substring(0, 8), out int result))
        {
            return false;
        }

        if (row.Substring(8, 1).Trim().IsNotEmpty())
        {
            return false;
        }

        return (int.TryParse(row.Substring(9, 4), out result));
    }

    /// <summary>
    /// With configured trunks, a number of at most five characters on a trunk starting with "L"
    /// plus an entry gets the extension prefixed. For example, entry "01", trunk "L012", number
    /// "1234" and extension "9" give "91234".
    /// </summary>
    private string GetDialnumber(string trunk, string originalDialnumber, string accesscode)
    {
        if (this.configuration.SeparatedNumbersTrunks.Count == 0)
        {
            return originalDialnumber;
        }

        if (this.configuration.SeparatedNumbersTrunks.Any(x => trunk.StartsWith("L" + x)) && originalDialnumber.Length <= 5)
        {
            return accesscode + originalDialnumber;
        }
        else
        {
            return originalDialnumber;
        }
    }
    #endregion
}
