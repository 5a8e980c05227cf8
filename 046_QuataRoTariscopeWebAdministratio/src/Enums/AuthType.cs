/*
 * Selects the sign-in mode stored in PersonalAreaSettings.Authentication.
 */
namespace QuataRo.Tariscope.WebAdministration.Settings.Enums
{
    public enum AuthType
    {
        Tariscope,
        AD
    }
}
