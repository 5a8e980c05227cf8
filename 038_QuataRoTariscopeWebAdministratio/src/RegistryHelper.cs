using Microsoft.Win32;
using QuataRo.Speech.AppSettings;
using QuataRo.Tariscope.Common;
using System.IO;
using System.Runtime.InteropServices;

namespace QuataRo.Tariscope.WebAdministration.Share
{
    /// <summary>
    /// Configuración centralizada del paquete en multiplataforma
    /// </summary>
    public static class RegistryHelper
    {
        /// <summary>
        /// Walues Name
        /// </summary>
        public const string KEY_NAME = "QuataRo Tariscope";
        
        /// <summary>
        /// Wtites a new Value default(string.Empty) in windows or new  AppSettingsStream in Linux
        /// </summary>
        /// <param name="ValueName"></param>
        /// <param name="Value"></param>
        public static void WriteValue(string ValueName, string Value)
        {
            // Windows is checked first; on any other platform besides Linux the write is silently
            // skipped.
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                Windows.WriteValue(ValueName, Value);
                return;
            }

            if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                Linux.WriteValue(ValueName, Value);
            }
        }

        /// <summary>
        /// Reads a Value in windows or AppSettingsStream in Linux. Returns defaultValue when
        /// OS does not apply
        /// </summary>
        /// <param name="ValueName"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static string ReadValue(string ValueName, string defaultValue = "")
        {
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                return Windows.ReadValue(ValueName, defaultValue);
            }

            if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                return Linux.ReadValue(ValueName, defaultValue);
            }
            
            // On platforms other than Windows and Linux nothing is read and the default is
            // returned.
            return defaultValue;
        }

        /// <summary>
        /// Operaciones en registro de Windows
        /// </summary>
        private class Windows
        {
            /// <summary>
            /// Escribe un valor string en el registro de Windows. En caso de no existir la clave, es creada automáticamente
            /// </summary>
            /// <param name="ValueName"></param>
            /// <param name="Value"></param>
            public static void WriteValue(string ValueName, string Value)
            {
                RegistryKey rk = Registry.LocalMachine;

                // Opening for write under HKLM normally requires administrator rights; without
                // them this throws rather than returning null.
                rk = rk.OpenSubKey("SOFTWARE", true);
                RegistryKey rks = rk.OpenSubKey(KEY_NAME, true);
                if (rks == null)
                {
                    CreateKey(rk);
                    // The key is reopened because CreateKey discards the key that CreateSubKey
                    // returns.
                    rks = rk.OpenSubKey(KEY_NAME, true);
                }
                if (rks != null)
                {
                    rks.SetValue(ValueName, Value);
                    rks.Close();
                }

                try
                {
                    rk.Close();
                }
                catch
                {
                }
            }

            /// <summary>
            /// Lee un valor string del registro de windows, en caso de no existir en las claves configuradas, devuelve defaultValue
            /// </summary>
            /// <param name="ValueName"></param>
            /// <param name="defaultValue"></param>
            /// <returns></returns>
            public static string ReadValue(string ValueName, string defaultValue = "")
            {
                string value = defaultValue;
                RegistryKey rk = Registry.LocalMachine;

                rk = rk.OpenSubKey("SOFTWARE");
                RegistryKey rks = rk.OpenSubKey(KEY_NAME);
                if (rks != null)
                {
                    // When the key exists but the value does not, the result is an empty string,
                    // not defaultValue.
                    value = rks.GetValue(ValueName)?.ToString() ?? "";
                    rks.Close();
                    return value;
                }

                try
                {
                    rk.Close();
                }
                catch
                {
                }
                return defaultValue;
            }


            /// <summary>
            /// Crea una clave si no existe
            /// </summary>
            /// <param name="rk"></param>
            private static void CreateKey(RegistryKey rk)
            {
                rk.CreateSubKey(KEY_NAME);
            }
        }
        
        /// <summary>
        /// Toda configuración en Linux
        /// </summary>
        private class Linux
        {
            /// <summary>
            /// Writes the Value
            /// </summary>
            /// <param name="ValueName"></param>
            /// <param name="Value"></param>
            public static void WriteValue(string ValueName, string Value)
            {
                // The settings file is reopened on every call, so each write is persisted
                // immediately.
                using (var CfgFile = new AppSettingsStream(Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), ".server_settings")))
                {
                    CfgFile.Write(ValueName, Value);
                }
            }

            /// <summary>
            /// Reads the Value
            /// </summary>
            /// <param name="ValueName"></param>
            /// <param name="defaultValue"></param>
            /// <returns></returns>
            public static string ReadValue(string ValueName, string defaultValue = "")
            {
                using (var CfgFile = new AppSettingsStream(Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), ".server_settings")))
                {
                    return CfgFile.Read<string>(ValueName, defaultValue);
                }
            }
        }
    }
}
