/*
 * Pairs a device name with whether it has an observer.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class DeviceObserverLinkModel
    {
        public bool HasObserver { get; set; }
        public string Name { get; set; }
    }
}
