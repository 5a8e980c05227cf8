/*
 * Keeps SSH client settings, localhost on port 22 with empty login and password by default; Get
 * serialises them to XML and Set returns what FromXml builds from Model.
 */
using System;
using QuataRo.Shared.Extensions;

namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    [Serializable]
    public class SSHClientSourceSettings : ISourceSettings
    {
        public string Host { get; set; } = "localhost";
        public int Port { get; set; } = 22;
        public string Login { get; set; } = string.Empty;
        public string Password { get; set; } = string.Empty;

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
