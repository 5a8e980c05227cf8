/*
 * Keeps rlogin client settings, defaulting to localhost port 513 with login admin and an empty
 * password; Get converts them to XML with ToXml, and Set returns what FromXml builds from Model.
 */
using System;
using QuataRo.Shared.Extensions;

namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    [Serializable]
    public class RLoginClientSourceSettings : ISourceSettings
    {
        public string Host { get; set; } = "localhost";
        public int Port { get; set; } = 513;
        public string Login { get; set; } = "admin";
        public string Password { get; set; } = string.Empty;
        public string LoginRequest { get; set; } = "ogin";
        public string PasswordRequest { get; set; } = "assword";

        public string Get()
        {
            return this.ToXml();
        }

        public ISourceSettings Set(string Model)
        {
            return this.FromXml(Model);
        }
    }
}
