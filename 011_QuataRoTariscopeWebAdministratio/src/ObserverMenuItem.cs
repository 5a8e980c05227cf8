/*
 * Describes one menu entry by name, realtime support, remote flag and server ID.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ObserverMenuItem
    {
        public string Name { get; set; }

        public bool IsSupportRealtime { get; set; }

        public bool IsRemote { get; set; }

        public int ServerID { get; set; }
    }
}
