/*
 * Outcome of an activation request: whether the upload succeeded and the request file path.
 */
namespace QuataRo.Tariscope.WebAdministration.License.Models
{
	public class SendRequestResult
	{
		public bool IsOK { get; set; }
		public string RKFilePath { get; set; }
	}
}
