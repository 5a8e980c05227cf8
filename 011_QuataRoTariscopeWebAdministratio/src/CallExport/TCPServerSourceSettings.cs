/*
 * Keeps TCP server source settings, port 513 by default with empty login and password; Get writes
 * them as XML and Set returns what FromXml builds.
 */
using System;
using QuataRo.Shared.Extensions;

namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    [Serializable]
    public class TCPServerSourceSettings : ISourceSettings
    {
        public int Port { get; set; } = 513;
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
