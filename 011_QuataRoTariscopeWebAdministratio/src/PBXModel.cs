/*
 * Identifies a PBX by its ID, a node ID and a name.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class PBXModel
    {
        public int Id { get; set; }

        public int NodeId { get; set; }

        public string Name { get; set; }
    }
}
