/*
 * A typed value: a type name with its value as text.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class TCXResponseValueModel
    {
		public string type { get; set; }

		public string _value { get; set; }
	}
}
