/*
 * Keeps TCP client source settings, localhost port 23 by default, with login and password plus the
 * LoginRequest and PasswordRequest strings; Get serialises to XML and Set returns FromXml's
 * result.
 */
using System;
using QuataRo.Shared.Extensions;

namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    [Serializable]
    public class TCPClientSourceSettings : ISourceSettings
    {
        public string Host { get; set; } = "localhost";
        public int Port { get; set; } = 23;
        public string Login { get; set; } = string.Empty;
        public string Password { get; set; } = string.Empty;
        public string LoginRequest { get; set; } = "login";
        public string PasswordRequest { get; set; } = "password";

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
