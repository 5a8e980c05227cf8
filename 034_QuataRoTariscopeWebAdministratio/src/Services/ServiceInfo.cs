using Google.Protobuf.WellKnownTypes;
using QuataRo.Tariscope.WebAdministration.Server.Hub;

namespace QuataRo.Tariscope.WebAdministration.Server.Services
{
    /// <summary>
    /// A registered service and the time of its last register or ping.
    /// </summary>
    public class ServiceInfo
    {
        public TariscopeService TariscopeService { get; set; }

        public Timestamp LastPing { get; set; }
    }
}
