/*
 * Flattened view of the loaded license that LicenseService builds and caches; Default supplies the
 * values used when no key loads.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.License.Models
{
	public class TariscopeInfo
	{
        public DateTime ValidTo { get; set; }
        public DateTime SupportTo { get; set; }
		public bool IsValid { get; set; }
		public bool IsProvider { get; set; }
		public bool IsTrial { get; set; }
		public bool FraudIncluded { get; set; }
		public string Features { get; set; }
		public string SerialKey { get; set; }
		public string KeyDescription { get; set; }
		public string EditionKey { get; set; }
		public string RestrictKey { get; set; }
		public string RestrictTypesKey { get; set; }
		public string Owner { get; set; }
		public int AbonentsAmount { get; set; }		
		public string ValidToMessage { get; set; }
		public string SupportToMessage { get; set; }
		/// <summary>
		/// Placeholder for a missing key: not valid, not trial, provider edition with one
		/// subscriber, fraud flag on and features all "no". Support ends at the moment of the call,
		/// and ValidTo stays at DateTime.MinValue.
		/// </summary>
		public static TariscopeInfo Default()
		{
			return new TariscopeInfo
			{
				IsValid = false,
				IsTrial = false,
				SerialKey = "EMPT-Y___-___E-MPTY",
				IsProvider = true,
				AbonentsAmount = 1,
				FraudIncluded = true,
				Features = "no|no|no",				
				SupportTo = DateTime.Now,
				Owner = "QuataRo",
				KeyDescription = "Default key",
				EditionKey = "Provider"
			};
		}
	}
}
