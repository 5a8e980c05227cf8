/*
 * Maps a dialed telephone string to a country-prefixed form and picks a numeric prefix for it.
 * NormalizeNumber strips a leading plus or the combined long-distance and international prefix,
 * swaps a long-distance code for the country code, or prepends country and area codes. GetIdentity
 * returns, as an int, the first prefix it matches: an additional prefix, country plus area code,
 * country code, or else the first character. Both methods keep no state.
 */
namespace QuataRo.Tariscope.WebAdministration.Share
{    
    /// <summary>
    /// Funciones de parseo de identificadores numéricos
    /// </summary>
    public static class NumberFunctions
    {
        /// <summary>
        /// Normilza un ID Number (de ser posible)
        /// </summary>
        /// <param name="Telephone"></param>
        /// <param name="CountryCode"></param>
        /// <param name="AreaCode"></param>
        /// <param name="LongDistanceCode"></param>
        /// <param name="InternationalCode"></param>
        /// <returns></returns>
        public static string NormalizeNumber(string Telephone, string CountryCode, string AreaCode, string LongDistanceCode, string InternationalCode)
        {
            if (Telephone.StartsWith("+"))
                return Telephone.Substring(1);

            if (!string.IsNullOrWhiteSpace(LongDistanceCode))
            {
                string InternationalPrefix = LongDistanceCode + InternationalCode;

                // The combined prefix is tested before the bare long-distance code, which it
                // starts with. Example: codes "0" and "0" give "00", so "0034912" becomes "34912".
                if (Telephone.StartsWith(InternationalPrefix))
                    return Telephone.Substring(InternationalPrefix.Length);

                // Example: long-distance "0" and country "53" turn "07123" into "537123".
                if (Telephone.StartsWith(LongDistanceCode))
                    return CountryCode + Telephone.Substring(LongDistanceCode.Length);

                if (!Telephone.StartsWith(CountryCode))
                    return CountryCode + AreaCode + Telephone;
            }

            // Without a long-distance code, only a leading plus changes the number.
            return Telephone;
        }

        /// <summary>
        /// Obtiene un costo asociado l prefijo de un identificador de teléfono
        /// </summary>
        /// <param name="Telephone"></param>
        /// <param name="CountryCode"></param>
        /// <param name="AreaCode"></param>
        /// <param name="AdditionalDirections"></param>
        /// <returns></returns>
        public static int GetIdentity(string Telephone, string CountryCode, string AreaCode, string[] AdditionalDirections)
        {
            if (string.IsNullOrWhiteSpace(Telephone))
                return 0;

            string sAreaCode = CountryCode + AreaCode;

            // Prefixes are tried in array order, and the first match wins over the country checks
            // below.
            foreach (var item in AdditionalDirections)
            {
                if (Telephone.StartsWith(item))
                {
                    // A non-numeric prefix fails to parse, so 0 is returned.
                    int.TryParse(item, out int value);
                    return value;
                }
                    
            }                

            // Checked before the country code alone because this prefix is longer and more
            // specific.
            if (Telephone.StartsWith(sAreaCode))
            {
                int.TryParse(sAreaCode, out int value);
                return value;
            }                

            if (Telephone.StartsWith(CountryCode))
            {
                int.TryParse(CountryCode, out int value);
                return value;
            }
            else
            {
                // A non-digit first character fails to parse and yields 0.
                int.TryParse(Telephone[0].ToString(), out int value);
                return value;
            }                
        }
    }
}
