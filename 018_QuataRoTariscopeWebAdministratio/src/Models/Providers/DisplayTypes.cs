/*
 * Units in which provider views show call durations and money amounts, each stored in one byte.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers
{
    public enum DurationDisplayType : byte
    {
        Seconds,
        Minutes,
        ThousandMinutes
    }

    public enum MoneyDisplayType : byte
    {
        Units,
        ThousandUnits
    }
}
