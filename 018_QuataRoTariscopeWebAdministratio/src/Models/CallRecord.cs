namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
	/// <summary>
	/// One row of the calls view (viCalls); its property names are the view's column names.
	/// </summary>
	public class CallRecord
	{
		public int ID { get; set; }
		public int NodeId { get; set; }
		public int PBXID { get; set; }
		public DateTime CallDateTime { get; set; }
		public DateTime CallDate { get; set; }
		public TimeSpan CallTime { get; set; }
		public DateTime EndDateTime { get; set; }
		public int RecType { get; set; }
		public int CallType { get; set; }
		public int CallDirection { get; set; }
		public string Originator { get; set; }
		public string OriginatorAuxId { get; set; }
		public string Terminator { get; set; }
		public string TerminatorAuxId { get; set; }
		public string NumberA { get; set; }
		public string NumberB { get; set; }
		public string CallDuration { get; set; }
		public int CallDurationDays { get; set; }
		public int CallSeconds { get; set; }
		public double Cost { get; set; }
		public double Cost2 { get; set; }
		public int ParentCallID { get; set; }
		public string AccessCode { get; set; }
		public string Dialnumber { get; set; }
		public string OriginalDialnumber { get; set; }
		public string CLID { get; set; }
		public string OriginalClid { get; set; }
		public string DNIS { get; set; }
		public string FromAbonent { get; set; }
		public string FromDepartment { get; set; }
		public string ToDepartment { get; set; }
		public string FromTelephone { get; set; }
		public string ToTelephone { get; set; }
		public string CallingParty { get; set; }
		public string CalledParty { get; set; }
		public int CategoryID { get; set; }
		public string Tarif { get; set; }
		public string RingTime { get; set; }
		public string HoldTime { get; set; }
		public int ReleaseCause { get; set; }
		public string AuthCode { get; set; }
		public string ProjectCode { get; set; }
	}
}
