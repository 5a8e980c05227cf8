/*
 * Holds one row of the account services history as plain settable properties, so a reader that
 * maps columns by name can fill it. It has no logic and makes no checks of its own.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
	/// <summary>
	/// One row of the services view (viAccountHistory); its property names are the view's column
	/// names.
	/// </summary>
	public class AbonentServiceHistory
	{
		public int ID { get; set; }
		public int NodeId { get; set; }
		public int PbxId { get; set; }
		public int AbonentID { get; set; }
		public string AbonentName { get; set; }
		public string DN { get; set; }
		public int AbonentServiceID { get; set; }
		public int ServiceID { get; set; }
		public string ServiceName { get; set; }
		public string ServiceCode { get; set; }
		public int ServicePeriod { get; set; }
		public DateTime RecDate { get; set; }
		public string Description { get; set; }
		/// <summary>
		/// Payment and Charge are double, so amounts are binary floating point and may not hold
		/// exact decimal cents.
		/// </summary>
		public double Payment { get; set; }
		public double Charge { get; set; }
		public DateTime FromDate { get; set; }
		public DateTime ToDate { get; set; }
		public string BankAuthority { get; set; }
		public int ServiceUsedAmount { get; set; }
	}
}
