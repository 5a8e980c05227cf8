/*
 * Enumerations for who owns a view and which kind of data it shows.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
	public enum ViewOwnerModel
	{
		QuataRo,
		Your,
		Share,
		Other,
	}

	public enum ViewTypeModel
	{
		Calls,
		Services,
		IPTraffic,
		ProviderDetalization,
		CallsJoinPhoneBook,
	}
}
