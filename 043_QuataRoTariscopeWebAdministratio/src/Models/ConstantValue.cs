using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using System;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Costanti da passare alla segnalazione
    /// </summary>
    public class ConstantValue
    {
        /// <summary>
        /// Restituisce il valore della costante
        /// </summary>
        private readonly Func<string> GetValue;

        /// <summary>
        /// Nome della variabile
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Descrizione della variabile
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Tipo di costante
        /// </summary>
        public ConstantType Type { get; set; }

        /// <summary>
        /// With this constructor GetValue stays null, so Value() would throw.
        /// </summary>
        private ConstantValue()
        {
        }

        /// <summary>
        /// The delegate runs on every Value() call, so constants such as dates are computed when
        /// read, not when built.
        /// </summary>
        public ConstantValue(Func<string> func)
        {
            GetValue = func;
        }

        /// <summary>
        /// Restituice il valore della costante
        /// </summary>
        /// <returns></returns>
        public string Value()
        {
            return GetValue();
        }
    }
}
