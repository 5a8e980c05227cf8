/*
 * Supplies the device setup wizard with stored settings, lookup lists and a few small writes. Each
 * method opens its own connection from TariscopeSettings and disposes it before returning. Named
 * settings are read through Properties.GetProperty, while currencies, dialing codes, providers,
 * PBX types and data sources come from DAL classes or factories. IncrementWizardCounter and
 * IsFirstLaunch share one stored counter, so IsFirstLaunch reports true until the counter has been
 * raised above zero. Cancel deletes a device record by ID and discards any error.
 */
using Newtonsoft.Json;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.DeviceWizard
{
    public class DeviceWizardManager
    {
        /// <summary>
        /// Property key shared by IncrementWizardCounter and IsFirstLaunch. Both parse it the same
        /// way, so they agree on what counts as zero.
        /// </summary>
        private const string INITIAL_WIZARD_COUNTER = "INITIALWIZARDCOUNTER";

        public string GetVAT()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return Properties.GetProperty(con, "VAT");
        }
        public string GetDefaultContryCode()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return Properties.GetProperty(con, "COUNTRYCODE");
        }
        public string GetCompanyName()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return Properties.GetProperty(con, "COMPANYNAME");
        }
        public string GetAutoAssignAccountID()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return bool.Parse(Properties.GetProperty(con, "AUTOASSIGNEDACCOUNTID")) ? "checked": "";
        }

        public List<CurrencyName> LoadCurrency()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return CurrencyNames.Instance(con).Load();
        }

        public int GetMainCurrency()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return CurrencyNames.Instance(con).GetMainCurrency();
        }

        public List<string> LoadCurrencyProfiles()
        {
            // The configuration folder is set before GetProfiles so that profiles are read from
            // the common Tariscope folder.
            Common.CurrencyConfiguration.SetConfigurationFolder(Common.TariscopeCommonPath.GetTariscopeCommonFolder());
            return Common.CurrencyConfiguration.GetProfiles();
        }

        public List<TelephoneCodeInfo> CountryCodes()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DAL.TelephoneCodes.Instance(con).LoadCountryCodes();
        }

        public List<CodeInfo> RegionCodes(string Code)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return Telephones.Instance(con).GetRegionList(0, Code);
        }

        public List<Parser.PBXTypesModel> GetPBXTypes()
        {
            return Parser.ParsersFactory.ReadPBXTypes();
        }

        public bool IsZeroNodes()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DAL.Nodes.Instance(con).Load().Count == 0;
        }

        public List<StreamDataSource> GetAllDataSources()
        {
            return DataSourceFactory.GetAll().ToList();
        }

        public Dictionary<int, string> GetDNRangeTypes(string tel, string ip4, string ip6)
        {
            // Keys are the integer values of DNRangeTypeEnum, and the display texts come from the
            // caller.
            return new Dictionary<int, string>()
            {
                {(int)DNRangeTypeEnum.Telephone,tel },
                {(int)DNRangeTypeEnum.IPv4,ip4 },
                {(int)DNRangeTypeEnum.IPv6,ip6 }
            };
        }

        public Dictionary<int, string> GetProviders(string NotOverride)
        {
            Dictionary<int, string> providers = new Dictionary<int, string>();
            // The entry with key 0 is added only when NotOverride has text. If a provider loaded
            // below also has ID 0, or two providers share an ID, Dictionary.Add throws.
            if (!string.IsNullOrWhiteSpace(NotOverride))
                providers.Add(0, NotOverride);
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var data = DAL.CallProviders.Instance(con).Load();
                foreach (var item in data)
                    providers.Add(item.ID, item.Name);
            }
            return providers;
        }
        public int IncrementWizardCounter()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // TryParse sets counter to 0 when the property is missing or not numeric. For
                // example, an empty store gives 0, the increment makes it 1, and 1 is saved and
                // returned.
                Int32.TryParse(Properties.GetProperty(con, INITIAL_WIZARD_COUNTER), out int counter);
                counter++;
                Properties.SetProperty(con, INITIAL_WIZARD_COUNTER, counter.ToString(), "INITIAL_WIZARD_COUNTER");
                return counter;
            }
        }
        public bool IsFirstLaunch()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // A missing or unparsable counter counts as 0, so it is treated as a first launch.
                Int32.TryParse(Properties.GetProperty(con, INITIAL_WIZARD_COUNTER), out int counter);
                return counter == 0;
            }
        }

        /// <summary>
        /// Walks from the device to its node and then to the node's departments, returning 0 as
        /// soon as any link is missing. Otherwise it returns the ID of the first department loaded
        /// for that node.
        /// </summary>
        public int GetRootDepartment(int DeviceID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var pbx = PBXs.Instance(con).Details(DeviceID);
                if (pbx == null) return 0;
                var node = DAL.Nodes.Instance(con).Details(pbx.NodeID);
                if (node == null) return 0;
                var depts = Departments.Instance(con).Load(node.ID, true);
                if (depts == null || depts.Count == 0) return 0;
                return depts[0].ID;
            }
        }

        public void Cancel(int DeviceID, string Observer)
        {
            // Any failure during the delete is swallowed, so the caller gets no sign of whether
            // the device was removed.
            try
            {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    PBXs.Instance(con).Delete(DeviceID);
                }
            }
            catch
            {
                // ignore
            }
        }
    }
}
