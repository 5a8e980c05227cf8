/*
 * Turns database values from a SqlDataReader column or a SqlParameterCollection entry into
 * nullable decimal or int, mapping DBNull to null; two helpers also map a chosen sentinel integer
 * to null.
 */
using System;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Extensions
{
    public static class ConvertDataReader
    {
        public static decimal? ToNullableDecimal(this SqlDataReader rs, string Name)
        {
            return !rs.IsDBNull(rs.GetOrdinal(Name)) ? Convert.ToDecimal(rs[Name]) : (decimal?)null;
        }

        public static int? ToNullableInt32(this SqlDataReader rs, string Name)
        {
            return !rs.IsDBNull(rs.GetOrdinal(Name)) ? Convert.ToInt32(rs[Name]) : (int?)null;
        }

        public static int? ToNullableInt32(this SqlParameterCollection parameters, string Name)
        {
            return !(parameters[Name].Value is DBNull) ? Convert.ToInt32(parameters[Name].Value) : (int?)null;
        }

        /// <summary>
        /// DBNull returns null before any conversion; otherwise, with NullValue 0, a value of 0
        /// yields null and 5 yields 5.
        /// </summary>
        public static int? ToNullableInt32If(this SqlParameterCollection parameters, string Name, int NullValue)
        {
            if (parameters[Name].Value is DBNull) return null;
            int val = Convert.ToInt32(parameters[Name].Value);
            if (val != NullValue) return val;
            return null;
        }

        /// <summary>
        /// Returns null when i equals value, so (-1).NullIf(-1) is null and 7.NullIf(-1) is 7.
        /// </summary>
        public static int? NullIf(this int i, int value)
        {
            return i != value ? i : (int?)null;
        }
    }
}
