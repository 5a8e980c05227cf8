/*
 * Bundles the archive and restore options into one object of public fields.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ArchiveThreadArgumentsModel
    {
		public string Filename;
		public string FilterText;
		public bool RestoreIgnoreIdentity;
		public int RestorePBXID;
		public bool ArchiveRemoveCalls;
	}
}
