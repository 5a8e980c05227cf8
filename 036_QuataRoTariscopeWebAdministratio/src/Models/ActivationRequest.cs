/*
 * Holds a user's activation form; CreateRKFile writes SerialKey, Email and Comment when a serial
 * is given, otherwise the owner fields.
 */
namespace QuataRo.Tariscope.WebAdministration.License.Models
{
	public class ActivationRequest
	{
		public string SerialKey { get; set; }
		public string Email { get; set; }
		public string Comment { get; set; }
		public string Owner { get; set; }
		public string Address { get; set; }
		public string Contact { get; set; }
	}
}
