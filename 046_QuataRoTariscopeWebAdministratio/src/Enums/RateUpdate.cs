/*
 * Values for PersonalAreaSettings.RateUpdateActivation; the shared defaults use NextMonth.
 */
namespace QuataRo.Tariscope.WebAdministration.Settings.Enums
{
    public enum RateUpdate
    {
        NextDay,
        NextWeek,
        NextMonth
    }
}
