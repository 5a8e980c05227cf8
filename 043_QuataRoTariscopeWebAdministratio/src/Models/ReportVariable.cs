/*
 * Describes a report variable by its name, description, required flag, type and list of values,
 * and picks a starting value for it.
 */
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Variabile contenuta nel manifesto relativo alla segnalazione
    /// </summary>
    public class ReportVariable
    {
        public ReportVariable()
        {
            // Values starts empty rather than null, so GetDefaultValue can read Count straight
            // away.
            Values = new List<object>();
        }

        public string Name { get; set; }

        public string Description { get; set; }

        public bool IsRequired { get; set; }

        public VariableType Type { get; set; }

        public List<object> Values { get; set; }

        /// <summary>
        /// Inizializzo un valore di default per la variabile
        /// </summary>
        /// <returns>
        /// Default: stringa vuota
        /// </returns>
        public object GetDefaultValue()
        {
            // The first listed value wins over any type-based default, whatever its type.
            if (Values.Count > 0)
            {
                return Values[0];
            }
            // Number gives the int 0, not a decimal; Date gives 1 January 1900; Text, List and
            // unlisted types give an empty string.
            switch (Type)
            {
                case VariableType.Bool:
                    return false;

                case VariableType.Date:
                    return new DateTime(1900, 01, 01);

                case VariableType.Number:
                    return 0;

                default:
                    return string.Empty;
            }
        }

    }
}
