using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// The equipment (PBX) lists and the parser capabilities that the pages and the observers'
    /// managers ask for.
    /// </summary>
    public partial class DevicesManager
    {
        /// <summary>
        /// ID and name of every device the user may see: all for an administrator, otherwise
        /// those allowed in the user's rules.
        /// </summary>
        public Dictionary<int, string> LoadAllDevices(bool IsAdmin, Dictionary<int, bool> DevicesRules)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return PBXs.Instance(connection).Load()
                    .Where(x => IsAdmin || (DevicesRules != null && DevicesRules.TryGetValue(x.ID, out bool allowed) && allowed))
                    .ToDictionary(x => x.ID, y => y.Name);
            }
        }

        /// <summary>
        /// ID and name of every call provider; with a name given, key 0 stands for no provider.
        /// </summary>
        public Dictionary<int, string> GetProviders(string EmptyName)
        {
            var result = new Dictionary<int, string>();
            if (EmptyName != null)
            {
                result.Add(0, EmptyName);
            }
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (CallProvider provider in CallProviders.Instance(connection).Load())
                {
                    result[provider.ID] = provider.Name;
                }
            }
            return result;
        }

        /// <summary>
        /// Whether the device's parser is the 3CX one.
        /// </summary>
        public static bool Is3CX(int DeviceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var pbx = PBXs.Instance(connection).Details(DeviceID);
                return pbx?.PBXType != null && pbx.PBXType.Contains("3CX");
            }
        }

        /// <summary>
        /// Whether the parser of that type sends calls as they happen; an unknown type does not.
        /// </summary>
        public static bool IsSupportRealtime(string PBXType)
        {
            try
            {
                return ParsersFactory.GetParser(PBXType)?.IsSupported(PbxParserFeature.RealtimeEvents) ?? false;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
