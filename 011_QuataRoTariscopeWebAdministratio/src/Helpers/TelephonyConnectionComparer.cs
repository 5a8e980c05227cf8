/*
 * Treats telephony connections as equal when their CallIdentifier matches, so sets and Distinct
 * keep one connection per call; other fields are ignored.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Models.Helpers
{
    public class TelephonyConnectionComparer : IEqualityComparer<TelephonyConnection>
    {
        public bool Equals(TelephonyConnection x, TelephonyConnection y)
        {
            return x.CallIdentifier == y.CallIdentifier;
        }

        public int GetHashCode(TelephonyConnection employee)
        {
            return employee.CallIdentifier.GetHashCode();
        }
    }
}
