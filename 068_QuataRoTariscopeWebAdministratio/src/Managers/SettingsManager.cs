/*
 * Persists Settings as JSON in a fixed file under the Tariscope common folder. Save is an
 * extension method, so callers write settings.Save(), and Load never throws.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Models;
using System.IO;
using System.Runtime.CompilerServices;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers
{
    public static class SettingsManager
    {
        private const string SETTINGS_FILE_NAME = "3cx_integration.json";

        public static void Save(this Settings settings)
        {
            var txt = JsonConvert.SerializeObject(settings);
            File.WriteAllText(Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), SETTINGS_FILE_NAME), txt);
        }

        public static Settings Load()
        {
            try
            {
                var txt = File.ReadAllText(Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), SETTINGS_FILE_NAME));
                return JsonConvert.DeserializeObject<Settings>(txt);
            }
            catch
            {
                // A missing file or unreadable JSON yields a fresh Settings with constructor
                // defaults, including LastID -1.
                return new Settings();
            }
        }
    }
}
