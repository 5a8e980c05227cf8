/*
 * Holds the server URL, the Basic-auth login and password, and the poll interval in seconds, which
 * defaults to 10. ToString serializes these settings to XML for the Configuration property.
 */
using QuataRo.Shared.Extensions;
using System;

namespace QuataRo.Tariscope.DataSource.WebServicesOXO
{
    [Serializable]
    public class WebServiceSourceSettings
    {
        public string Login { get; set; }

        public string Password { get; set; }

        public override string ToString()
        {
            return Serializer.ToXml(this);
        }

        public string Server { get; set; } = "https://localhost:56002/services/taxation";

        public long RefreshInterval { get; set; } = 10;
    }
}
