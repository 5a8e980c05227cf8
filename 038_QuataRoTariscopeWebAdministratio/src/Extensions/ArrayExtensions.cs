using System;
using System.Globalization;
using System.Linq;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Share.Extensions
{
    /// <summary>
    /// Extensiones de métodos para Arreglos
    /// </summary>
    public static class ArrayExtensions
    {
        /// <summary>
        /// Obtiene un valor numérico de un conjunto de string de una línea de comandos.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="ArgumentName"></param>
        /// <param name="MinValue"></param>
        /// <param name="MaxValue"></param>
        /// <param name="DefaultValue"></param>
        /// <param name="Aliases"></param>
        /// <returns></returns>
        public static int GetIntArgument(this string[] array, string ArgumentName, int MinValue, int MaxValue, int? DefaultValue = null, params string[] Aliases)
        {
            // Aliases are compared against the lowercased argument, so they must be given in
            // lowercase. The value is the element after the alias; a missing alias gives index 0.
            int index = Array.FindIndex(array, x => Aliases.Contains(x.ToLower())) + 1;
            // An out-of-range or unparsable value falls back to DefaultValue, not to the nearest
            // bound.
            if (index > 0 && index < array.Length && int.TryParse(array[index], out int value) && value >= MinValue && value <= MaxValue)
            {
                return value;
            }

            if (DefaultValue.HasValue)
            {
                return DefaultValue.Value;
            }

            // With no usable value and no default, the argument is treated as required.
            throw new ArgumentNullException(ArgumentName);
        }

        /// <summary>
        /// Obtiene un valor numérico de un conjunto de string de una línea de comandos.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="ArgumentName"></param>
        /// <param name="DefaultValue"></param>
        /// <param name="Aliases"></param>
        /// <returns></returns>
        public static int GetIntArgument(this string[] array, string ArgumentName, int? DefaultValue = null, params string[] Aliases)
        {
            int index = Array.FindIndex(array, x => Aliases.Contains(x.ToLower())) + 1;
            if (index > 0 && index < array.Length && int.TryParse(array[index], out int value))
            {
                return value;
            }

            if (DefaultValue.HasValue)
            {
                return DefaultValue.Value;
            }

            throw new ArgumentNullException(ArgumentName);
        }

        /// <summary>
        /// Obtiene un valor booleano de un conjunto de string de una línea de comandos..
        /// </summary>
        /// <param name="array"></param>
        /// <param name="ArgumentName"></param>
        /// <param name="DefaultValue"></param>
        /// <param name="Aliases"></param>
        /// <returns></returns>
        public static bool GetBoolArgument(this string[] array, string ArgumentName, bool? DefaultValue = null, params string[] Aliases)
        {
            // A flag is true just by being present; absence returns the default, so a default of
            // true can never yield false.
            int index = Array.FindIndex(array, x => Aliases.Contains(x.ToLower()));
            if (index >= 0)
            {
                return true;
            }

            if (DefaultValue.HasValue)
            {
                return DefaultValue.Value;
            }

            throw new ArgumentNullException(ArgumentName);
        }

        /// <summary>
        /// Obtiene un valor fecha de un conjunto de string de una línea de comandos..
        /// </summary>
        /// <param name="array"></param>
        /// <param name="ArgumentName"></param>
        /// <param name="DefaultValue"></param>
        /// <param name="Aliases"></param>
        /// <returns></returns>
        public static DateTime GetDateArgument(this string[] array, string ArgumentName, DateTime? DefaultValue = null, params string[] Aliases)
        {
            int index = Array.FindIndex(array, x => Aliases.Contains(x.ToLower())) + 1;
            if (index > 0 && index < array.Length)
            {
                // The date must be exactly yyyyMMdd, for example 20240131; any other form throws
                // FormatException rather than falling back to the default.
                return DateTime.ParseExact(array[index], "yyyyMMdd", CultureInfo.InvariantCulture);
            }

            if (DefaultValue.HasValue)
            {
                return DefaultValue.Value;
            }

            throw new ArgumentNullException(ArgumentName);
        }

        /// <summary>
        /// Obtiene un valor string de un conjunto de string de una línea de comandos..
        /// </summary>
        /// <param name="array"></param>
        /// <param name="ArgumentName"></param>
        /// <param name="DefaultValue"></param>
        /// <param name="Aliases"></param>
        /// <returns></returns>
        public static string GetStringBase64Argument(this string[] array, string ArgumentName, string DefaultValue = null, params string[] Aliases)
        {
            int index = Array.FindIndex(array, x => Aliases.Contains(x.ToLower())) + 1;
            if (index > 0 && index < array.Length)
            {
                // The value is Base64-encoded UTF-8; invalid Base64 throws FormatException.
                return Encoding.UTF8.GetString(Convert.FromBase64String(array[index]));
            }

            // A whitespace-only default is treated as no default and the argument becomes
            // required.
            if (!string.IsNullOrWhiteSpace(DefaultValue))
                return DefaultValue;

            throw new ArgumentNullException(ArgumentName);
        }
    }
}
