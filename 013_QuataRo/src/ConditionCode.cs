/// <summary>
/// Коды завершения звонка в Avaya Session.
/// </summary>
public static class ConditionCode
{
    /// <summary>
    /// These codes are compared as strings, so both letters and digits match exactly as written.
    /// </summary>
    public const string MaxDuration = "4";
    public const string Normal = "9";
    public const string OutgoingFromSip = "A";
    public const string Rejected = "6";
    public const string CallerHungUp = "G";
    public const string CalledStationBusy = "I";
    public const string AnotherReason = "N";
}
