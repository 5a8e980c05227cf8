
/*
 * Fills an existing FilterGridView from a JSON provider detalization file: the owner and edit time
 * come from the deserialized view, and the name from the file name.
 */
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions
{
	public static class FilterGridViewExtensions
	{
		public static FilterGridView FromProviderDetalizationView(this FilterGridView FGV, string FilePath)
		{
			ProviderDetalizationView View = Newtonsoft.Json.JsonConvert.DeserializeObject<ProviderDetalizationView>(System.IO.File.ReadAllText(FilePath));
			// For "views/a.pdv" the name becomes "a".
			FGV.Name = System.IO.Path.GetFileNameWithoutExtension(FilePath);
			FGV.Owner = View.Owner;
			FGV.ModificationDate = View.LastEditTime;
			FGV.ViewType = "ProviderDetalization";
			return FGV;
		}
	}
}
