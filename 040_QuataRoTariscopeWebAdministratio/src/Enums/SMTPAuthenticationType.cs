/*
 * Chooses the SMTP login mode: none, credentials without SSL, or credentials with SSL.
 */
namespace QuataRo.Tariscope.WebAdministration.Mailer.Enums
{
    public enum SMTPAuthenticationType
    {
        None,
        Basic,
        SSL
    }
}
