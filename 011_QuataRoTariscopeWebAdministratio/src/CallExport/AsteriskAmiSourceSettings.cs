/*
 * Keeps Asterisk AMI connection settings, defaulting to localhost, port 5038 and login admin, and
 * turns them to and from XML through the shared ToXml and FromXml extensions.
 */
using System;
using QuataRo.Shared.Extensions;

namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    [Serializable]
    public class AsteriskAmiSourceSettings : ISourceSettings
    {
        public string Host { get; set; } = "localhost";
        public int Port { get; set; } = 5038;
        public string Login { get; set; } = "admin";
        public string Password { get; set; } = string.Empty;
        public bool RealtimeCallEvents { get; set; }
        public int TariscopePbxId { get; set; }

        public string Get()
        {
            return this.ToXml();
        }

        /// <summary>
        /// Callers should use the returned settings object.
        /// </summary>
        public ISourceSettings Set(string Model)
        {
            return this.FromXml(Model);
        }
    }
}
