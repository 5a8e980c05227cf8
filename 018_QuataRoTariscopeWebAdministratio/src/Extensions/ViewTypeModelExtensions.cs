/*
 * Maps a view type to the file extension used for its saved views.
 */
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions
{
	public static class ViewTypeModelExtensions
	{
		public static string GetFileExtension(this ViewTypeModel type, bool IncludeDot = true)
		{
			string DotStr = IncludeDot ? "." : "";

			switch (type)
			{
				// Every type except ProviderDetalization gets xml; for example, Calls with
				// IncludeDot false gives "xml".
				default:
					return DotStr + "xml";
				case ViewTypeModel.ProviderDetalization:
					return DotStr + "pdv";
			}
		}
	}
}
