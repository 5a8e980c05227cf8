/*
 * Holds one call record that a script fills and hands to the host through IScriptHost.AddCall.
 * CLID, DNIS, AuthCode, ProjectCode and ServiceName start as empty strings, while Originator,
 * Terminator and DialNumber start as null.
 */
using System;
using QuataRo.Tariscope.Common;

public class CallModel
{
    public DateTime CallDateTime { get; set; }

    public int CallDuration { get; set; }

    public string Originator { get; set; }

    public string Terminator { get; set; }

    public string DialNumber { get; set; }

    public int RingTime { get; set; }

    public decimal Cost { get; set; }

    public decimal Cost2 { get; set; }

    public int CallType { get; set; }

    /// <summary>
    /// RecordType starts as Regular and ReasonId starts at 16 unless the script sets them.
    /// </summary>
    public RecordTypeEnum RecordType { get; set; } = RecordTypeEnum.Regular;

    public string CLID { get; set; } = string.Empty;

    public string DNIS { get; set; } = string.Empty;

    public int ReasonId { get; set; } = 16;

    public string AuthCode { get; set; } = string.Empty;

    public string ProjectCode { get; set; } = string.Empty;

    public string ServiceName { get; set; } = string.Empty;
}
