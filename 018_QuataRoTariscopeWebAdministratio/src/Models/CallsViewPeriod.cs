namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
	/// <summary>
	/// Period of a calls, services or IP traffic view. SelectedMonth and SelectedYear read the
	/// view's Year and Month, Custom its From and To.
	/// </summary>
	public enum CallsViewPeriod
	{
		NoFilter,
		Today,
		Yesterday,
		ThisWeek,
		LastWeek,
		ThisMonth,
		LastMonth,
		ThisYear,
		LastYear,
		SelectedMonth,
		SelectedYear,
		Custom,
		Month3
	}
}
