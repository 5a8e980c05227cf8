/*
 * Values for PersonalAreaSettings.RateUpdateInterval; NoInterval is the zero-valued default
 * member.
 */
namespace QuataRo.Tariscope.WebAdministration.Settings.Enums
{
    public enum RateUpdateInterval
    {
        NoInterval,
        Day,
        Week,
        Month
    }
}
