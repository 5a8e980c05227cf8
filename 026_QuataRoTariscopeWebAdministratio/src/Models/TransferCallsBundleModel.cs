/*
 * Group of calls with an ID, plus a start date and number derived from the calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
	public class TransferCallsBundleModel
	{
		public int ID { get; set; }
		 /// <summary>
        /// Represents a bundle of calls to be transfered
        /// </summary>
        public List<CallLiteModel> Calls { get; set; }
		/// <summary>
		/// Uses the first call in list order, not the earliest call, and falls back to the first
		/// day of 1900 when Calls is null or empty.
		/// </summary>
		public DateTime StartDate { get => 
					            Calls?.FirstOrDefault()?.StartTime ?? new DateTime(1900,1,1);
				} 
		/// <summary>
		/// This is the smallest NumberA under default string comparison, and it is null when Calls
		/// is null or empty.
		/// </summary>
		public string NumberA { get => 
						        Calls?.Min(x=>x.NumberA);
				}

		public TransferCallsBundleModel()
		{
			Calls = new List<CallLiteModel>();
		}
	}
}
