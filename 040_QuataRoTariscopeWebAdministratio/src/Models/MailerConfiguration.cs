/*
 * Holds the SMTP and sender settings for the mailer, with defaults for an unauthenticated server
 * on localhost port 25. SmtpAuthenticationType is the only stored authentication setting; NeedAuth
 * and UseTLS are boolean views over it that are left out of JSON. Encrypt and Decrypt transform
 * only UserName and Password in place, through the base configuration class.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Mailer.Enums;

namespace QuataRo.Tariscope.WebAdministration.Mailer.Models
{
    public class MailerConfiguration : ConfigurationBase<MailerConfiguration>
    {
        public string SmtpServer { get; set; } = "localhost";
        public int SmtpPort { get; set; } = 25;
        public string UserName { get; set; } = string.Empty;
        public string Password { get; set; } = string.Empty;
        public SMTPAuthenticationType SmtpAuthenticationType { get; set; } = SMTPAuthenticationType.None;
        public string SenderAddress { get; set; } = "tariscope@yourcompany.com";
        public string SenderName { get; set; } = "Tariscope";
        public string ToAddress { get; set; } = "admin@yourcompany.com";
        public string Subject { get; set; } = "Tariscope";
        /// <summary>
        /// Used as the string.Format pattern in Mailer.SendAsync; the default "{0}" sends the body
        /// unchanged.
        /// </summary>
        public string MessageTemplate { get; set; } = "{0}";

        [JsonIgnore]
        public bool NeedAuth
        {
            get
            {

                return SmtpAuthenticationType != SMTPAuthenticationType.None;
            }
            // Setting true always selects Basic, which turns SSL back into Basic, so set this
            // before UseTLS.
            set
            {
                if (value == true)
                {
                    SmtpAuthenticationType = SMTPAuthenticationType.Basic;
                }
                else
                {
                    SmtpAuthenticationType = SMTPAuthenticationType.None;
                }
            }
        }

        [JsonIgnore]
        public bool UseTLS
        {
            get
            {
                return SmtpAuthenticationType == SMTPAuthenticationType.SSL;
            }
            set
            {
                // Ignored while authentication is None, so UseTLS = true on its own does nothing;
                // for example, None, then NeedAuth = true, then UseTLS = true gives SSL.
                if (SmtpAuthenticationType != SMTPAuthenticationType.None)
                {
                    if (value == true)
                    {
                        SmtpAuthenticationType = SMTPAuthenticationType.SSL;
                    }
                    else
                    {
                        SmtpAuthenticationType = SMTPAuthenticationType.Basic;
                    }
                }
            }
        }

        public override void Decrypt()
        {
            // Each call passes the property's name to the base helper along with its value.
            UserName = base.Decrypt(UserName, nameof(UserName));
            Password = base.Decrypt(Password, nameof(Password));
        }

        public override void Encrypt()
        {
            UserName = base.Encrypt(UserName, nameof(UserName));
            Password = base.Encrypt(Password, nameof(Password));
        }
    }
}
