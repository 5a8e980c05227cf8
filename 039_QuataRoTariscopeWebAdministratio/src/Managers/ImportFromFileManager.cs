/*
 * Imports telephone codes from a JSON file into the TelephoneCodes tables. Start parses the file
 * on the caller's thread, then hands the model to Work on a new thread. Work opens one SQL
 * connection and, for each selected country, resolves or creates the country row, adds its city
 * codes and optionally builds a provider hierarchy beneath it. Progress goes out through
 * Processing and results through Completed. Completed fires on the caller's thread when reading
 * fails and on the worker thread otherwise. The parameterless constructor leaves Settings null, so
 * SetSettings must run before Start.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    using Microsoft.Data.SqlClient;

    using Newtonsoft.Json;

    using QuataRo.Tariscope.DAL;
    using QuataRo.Tariscope.WebAdministration.Settings;
    using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
    using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Strings;

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Threading;

    public class ImportFromFileManager : IDisposable
    {
        /// <summary>
        /// Fixed row IDs for the shared code "1". InsertCountryIfNeed chooses between them by the
        /// en-US name instead of querying the database.
        /// </summary>
        private const int USA_ID = 12;
        private const int CANADA_ID = 13;

        /// <summary>
        /// ISNULL makes the query return 0 rather than DBNull when no row matches, so callers test
        /// for 0.
        /// </summary>
        private const string GET_COUNTRY_ID_QUERY = @"SELECT ISNULL((SELECT TOP 1 ID FROM TelephoneCodes WHERE Code=@p0) , 0)";
        /// <summary>
        /// Provider heads are recognised by a code starting with "kp" under the given parent, which
        /// matches how InsertProviderHead names them.
        /// </summary>
        private const string GET_COUNTRY_PROVIDER_ID_QUERY = @"SELECT ISNULL((SELECT TOP 1 ID FROM TelephoneCodes WHERE Code like 'kp%' AND ParentId=@p0) , 0)";

        public static Dictionary<string, object> StoreBuffer;

        private ImportFromFileOptions Settings;

        #region Events

        public event ImportFromFileEventHandler Processing;
        public event ImportFromFileCompleteEventHandler Completed;

        #endregion Events

        public ImportFromFileManager()
        {
            this.Settings = null;
        }

        public ImportFromFileManager(ImportFromFileOptions Settings)
        {
            this.Settings = Settings;
        }

        public void SetSettings(ImportFromFileOptions Settings)
        {
            this.Settings = Settings;
        }

        /// <summary>
        /// Parsing happens synchronously, so a file error or JSON error surfaces before any thread
        /// exists, and Start returns as soon as the worker is launched. When ReadModel fails,
        /// handlers first receive ReadModel's specific message and then a second Completed carrying
        /// CannotReadModel.
        /// </summary>
        public void Start()
        {
            ContainerModel _data = this.ReadModel();
            if (_data != null)
            {
                Thread _thread = new Thread(this.Work);
                _thread.Start(_data);
            }
            else
            {
                this.Completed?.Invoke(new ImportFromFileCompleteEventArgs(Resource.CannotReadModel, false, 0));
            }
        }

        /// <summary>
        /// Builds code/name pairs for picking countries. Each name comes from Locale and falls back
        /// to en-US; for example, a locale absent from Names yields the en-US name. The pairs are
        /// sorted with culture-sensitive string.CompareTo. Unlike ReadModel, a missing file or bad
        /// JSON throws straight to the caller.
        /// </summary>
        public List<KeyValuePair<string, string>> GetCountries(string FilePath, string Locale)
        {
            Dictionary<string, string> _countries = new Dictionary<string, string>();

            string _contents = File.ReadAllText(FilePath);

            ContainerModel _data = JsonConvert.DeserializeObject<ContainerModel>(_contents);
            foreach (KeyValuePair<string, CountryModel> _kv in _data.Data)
            {
                _countries.Add(_kv.Key, _kv.Value.Names[_kv.Value.Names.ContainsKey(Locale) ? Locale : "en-US"]);
            }

            List<KeyValuePair<string, string>> _sortedCountries = _countries.ToList();

            _sortedCountries.Sort((l, r) =>
            {
                return l.Value.CompareTo(r.Value);
            });

            return _sortedCountries;
        }

        private ContainerModel ReadModel()
        {
            // Reports FileNotFound and returns null so that Start never launches the worker.
            if (!File.Exists(this.Settings.File))
            {
                this.Completed?.Invoke(new ImportFromFileCompleteEventArgs(Resource.FileNotFound, false, 0));
                return null;
            }
            String _fileContent = File.ReadAllText(this.Settings.File);

            // Only deserialization is guarded here. A read error from ReadAllText propagates out
            // of Start.
            try
            {
                return JsonConvert.DeserializeObject<ContainerModel>(_fileContent);
            }
            catch (Exception ex)
            {
                this.Completed?.Invoke(new ImportFromFileCompleteEventArgs(ex.Message, false, 0));
                return null;
            }
        }

        private void Work(object data)
        {
            try
            {
            // Input that is not a ContainerModel ends the thread silently, without raising
            // Completed.
            if (data is ContainerModel _data)
            {
                using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
                {
                    int _countryID = 0;
                    int _totalImported = 0;
                    // Denominator for progress events: every country in the file, or the size of
                    // the selected list. A selected code that is absent from the file still counts
                    // toward Total.
                    int _total = this.Settings.AllCountries ? _data.Data.Count : this.Settings.Countries.Count;

                    TelephoneCodes _controler = TelephoneCodes.Instance(cn);

                    foreach (KeyValuePair<string, CountryModel> country in _data.Data)
                    {
                        if (this.Settings.AllCountries || this.Settings.Countries.Contains(country.Key))
                        {
                            // Count is the number of countries finished before this one, so the
                            // first event carries 0.
                            this.Processing?.Invoke(new ImportFromFileEventArg(country.Value.Names[country.Value.Names.ContainsKey(this.Settings.Locale) ? this.Settings.Locale : "en-US"], _total, _totalImported));

                            // _countryID can come back 0 when no row exists and none could be
                            // added. City codes whose parent lookup also fails are then added
                            // under parent 0.
                            this.InsertCountryIfNeed(country, _controler, cn, out _countryID);

                            this.InsertCountryCodes(country, _controler, _countryID);

                            if (this.Settings.IncludeProviders)
                            {
                                this.InsertCountryProviderCodes(country, _controler, cn, _countryID);
                            }
                            _totalImported++;
                        }
                    }

                    // Success is reported only when every selected country ran without throwing.
                    // Any exception aborts the remaining countries and reports 0 imported, even
                    // though earlier countries are already written.
                    this.Completed?.Invoke(new ImportFromFileCompleteEventArgs(Resource.Completed, true, _totalImported));
                }
            }
            }
            catch (Exception ex)
            {
                this.Completed?.Invoke(new ImportFromFileCompleteEventArgs(ex.Message, false, 0));
            }
        }

        /// <summary>
        /// The test for code "1" uses the dictionary key, while the lookup uses Value.Code. Key
        /// "+1" with en-US name "USA" yields USA_ID; any other name yields CANADA_ID. Neither case
        /// touches the database. Other countries are matched by exact Code, and a row is added only
        /// when the result is 0.
        /// </summary>
        private void InsertCountryIfNeed(KeyValuePair<string, CountryModel> country, TelephoneCodes controler, SqlConnection cn, out int CountryID)
        {
            if (country.Key.Replace("+", "") == "1")
            {
                CountryID = (country.Value.Names["en-US"] == "USA") ? USA_ID : CANADA_ID;
            }
            else
            {
                CountryID = this.ScalarQuery(cn, GET_COUNTRY_ID_QUERY, country.Value.Code);
            }

            if (CountryID == 0)
            {
                // The parent of a new country row is its code's first digit; for example, code
                // "44" is added under parent 4. A non-digit first character, such as '+', leaves
                // CountryID at 0 and adds nothing.
                if (int.TryParse(country.Value.Code[0].ToString(), out int _priority))
                {
                    CountryID = controler.AddCode(
                        ParentID: _priority,
                        Name: country.Value.Names["en-US"],
                        Code: country.Value.Code,
                        FromDate: country.Value.From,
                        ToDate: country.Value.To,
                        Area: null
                    );
                    if (CountryID != 0)
                    {
                        foreach (KeyValuePair<string, string> _n in country.Value.Names)
                        {
                            controler.AddLanguageString(CountryID, _n.Key, _n.Value);
                        }
                    }
                }
            }
        }

        private void InsertCountryCodes(KeyValuePair<string, CountryModel> country, TelephoneCodes controler, int CountryID)
        {
            // Cities are sorted in place with CodeModel's default comparison before insertion.
            // Because FindParent is called after earlier cities were added, this order decides
            // which previously inserted codes are available as parents.
            country.Value.Cities.Sort();
            foreach (CodeModel _city in country.Value.Cities)
            {
                int _parentID = controler.FindParent(_city.Code);
                // When no parent code is found, the city hangs directly under the country row.
                if (_parentID == 0)
                {
                    _parentID = CountryID;
                }

                // The stored row name is always English; with IncludeCountryNamesInCode it
                // becomes, for example, "Kyiv (Ukraine)".
                string _cityName = this.Settings.IncludeCountryNamesInCode ? $"{_city.Names["en-US"]} ({country.Value.Names["en-US"]})" : _city.Names["en-US"];
                int cityID = controler.AddCode(
                   ParentID: _parentID,
                   Name: _cityName,
                   Code: _city.Code,
                   FromDate: _city.From,
                   ToDate: _city.To,
                   Area: null
                );
                if (cityID > 0)
                {
                    foreach (KeyValuePair<string, string> _n in _city.Names)
                    {
                        // Each localized city name is paired with the country name in the same
                        // locale. When the country lacks that locale, the en-US country name is
                        // used instead.
                        string _name = this.Settings.IncludeCountryNamesInCode ? $"{_n.Value} ({(country.Value.Names.ContainsKey(_n.Key) ? country.Value.Names[_n.Key] : country.Value.Names["en-US"])})" : _n.Value;

                        controler.AddLanguageString(cityID, _n.Key, _name);
                    }
                }
            }
        }

        private void InsertCountryProviderCodes(KeyValuePair<string, CountryModel> country, TelephoneCodes controler, SqlConnection cn, int CountryID)
        {
            if (((country.Value.Providers != null) && (country.Value.Providers.Count > 0))) // Check Providers
            {
                // Builds one provider head per country, reusing it if it already exists. Under it,
                // InsertProviderGroupHead adds one group row per distinct provider name, and each
                // group holds that provider's codes.
                this.InsertProviderHead(country, cn, controler, CountryID, out int _groupHeadID);
                // Grouping by the en-US name places several code ranges of one operator under a
                // single group row.
                IEnumerable<IGrouping<string, CodeModel>> _providerList = country.Value.Providers.GroupBy(x => x.Names["en-US"]);
                foreach (IGrouping<string, CodeModel> _providerGroup in _providerList)
                {
                    // _groupHeadID may be 0 when no head could be made; the group is still
                    // attempted with that parent. A zero group ID skips all its codes.
                    this.InsertProviderGroupHead(country, controler, _groupHeadID, _providerGroup.Key, out int _mobileOperatorGroup);
                    if (_mobileOperatorGroup != 0)
                    {
                        foreach (CodeModel _prov in _providerGroup)
                        {
                            // Provider rows take their dates from the country rather than the
                            // provider entry. All three locales use the en-US provider name; only
                            // the bracketed country name is localized.
                            int _providerCoreID = controler.AddCode(
                                ParentID: _mobileOperatorGroup,
                                Name: this.Settings.IncludeCountryNamesInCode ? $"{_prov.Names["en-US"]} ({country.Value.Names["en-US"]})" : _prov.Names["en-US"],
                                Code: _prov.Code,
                                FromDate: country.Value.From,
                                ToDate: country.Value.To,
                                Area: null
                            );
                            if (_providerCoreID != 0)
                            {
                                // en
                                controler.AddLanguageString(_providerCoreID, "en-US", this.Settings.IncludeCountryNamesInCode
                                    ? $"{_prov.Names["en-US"]} ({(country.Value.Names.ContainsKey("en-US") ? country.Value.Names["en-US"] : country.Value.Names["en-US"])})"
                                    : _prov.Names["en-US"]);
                                // ru
                                controler.AddLanguageString(_providerCoreID, "ru-RU", this.Settings.IncludeCountryNamesInCode
                                  ? $"{_prov.Names["en-US"]} ({(country.Value.Names.ContainsKey("ru-RU") ? country.Value.Names["ru-RU"] : country.Value.Names["en-US"])})"
                                  : _prov.Names["en-US"]);
                                // uk
                                controler.AddLanguageString(_providerCoreID, "uk-UA", this.Settings.IncludeCountryNamesInCode
                                  ? $"{_prov.Names["en-US"]} ({(country.Value.Names.ContainsKey("uk-UA") ? country.Value.Names["uk-UA"] : country.Value.Names["en-US"])})"
                                  : _prov.Names["en-US"]);
                            }
                        }
                    }
                }
            }
        }

        private void InsertProviderHead(KeyValuePair<string, CountryModel> country, SqlConnection cn, TelephoneCodes controler, int CountryID, out int ProviderHeadID)
        {
            // The country ID is bound as a string parameter and compared against ParentId.
            ProviderHeadID = ScalarQuery(cn, GET_COUNTRY_PROVIDER_ID_QUERY, CountryID.ToString());

            if (ProviderHeadID == 0)
            {
                // The first code digit is stored as the Area of the head; a non-digit first
                // character leaves no head created.
                if (int.TryParse(country.Value.Code[0].ToString(), out int _priority))
                {
                    // The code is made unique with DateTime.Now.Ticks, so later lookups find the
                    // head by its "kp" prefix and parent rather than by exact code.
                    ProviderHeadID = controler.AddCode(
                        ParentID: CountryID,
                        Name: Resource.MobileProvidersEn,
                        Code: $"kp{DateTime.Now.Ticks}",
                        FromDate: country.Value.From,
                        ToDate: country.Value.To,
                        Area: _priority
                    );
                    if (ProviderHeadID != 0)
                    {
                        controler.AddLanguageString(ProviderHeadID, "en-US", Resource.MobileProvidersEn);
                        controler.AddLanguageString(ProviderHeadID, "ru-RU", Resource.MobileProvidersRu);
                        controler.AddLanguageString(ProviderHeadID, "uk-UA", Resource.MobileProvidersUk);
                    }
                }
            }
        }

        private void InsertProviderGroupHead(KeyValuePair<string, CountryModel> country, TelephoneCodes controler, int ProviderHeadID, string HeadName, out int ProviderGroupID)
        {
            // Starts at 0 so the caller skips the group when the country code does not begin with
            // a digit.
            ProviderGroupID = 0;

            if (int.TryParse(country.Value.Code[0].ToString(), out int _priority))
            {

                // Groups are not looked up first. Each call adds a new group row, so importing the
                // same country again adds another set of groups under the reused head.
                ProviderGroupID = controler.AddCode(
                    ParentID: ProviderHeadID,
                    Name: this.Settings.IncludeCountryNamesInCode ? $"{HeadName} ({country.Value.Names["en-US"]})" : HeadName,
                    Code: $"kp{DateTime.Now.Ticks}",
                    FromDate: country.Value.From,
                    ToDate: country.Value.To,
                    Area: _priority
                );

                if (ProviderGroupID != 0)
                {
                    controler.AddLanguageString(ProviderGroupID, "en-US", this.Settings.IncludeCountryNamesInCode ? $"{HeadName} ({(country.Value.Names.ContainsKey("en-US") ? country.Value.Names["en-US"] : country.Value.Names["en-US"])})" : HeadName);
                    controler.AddLanguageString(ProviderGroupID, "ru-RU", this.Settings.IncludeCountryNamesInCode ? $"{HeadName} ({(country.Value.Names.ContainsKey("ru-RU") ? country.Value.Names["ru-RU"] : country.Value.Names["en-US"])})" : HeadName);
                    controler.AddLanguageString(ProviderGroupID, "uk-UA", this.Settings.IncludeCountryNamesInCode ? $"{HeadName} ({(country.Value.Names.ContainsKey("uk-UA") ? country.Value.Names["uk-UA"] : country.Value.Names["en-US"])})" : HeadName);
                }
            }
        }

        private int ScalarQuery(SqlConnection cn, string Query, params string[] stringParams)
        {
            var _command = MSSQL.NewQuery(
                cn: cn,
                Text: Query,
                CommandTimeout: 30
            );

            for (int i = 0; i < stringParams.Length; i++)
            {
                var _parameter = _command.CreateParameter();
                _parameter.ParameterName = $"@p{i}";
                _parameter.Value = (object)stringParams[i] ?? DBNull.Value;
                _command.Parameters.Add(_parameter);
            }

            return Convert.ToInt32(_command.ExecuteScalar());
        }

        /// <summary>
        /// The file is deleted only when DeleteAfterProcess is set. Start reads the whole file
        /// before the worker begins, so disposing right after Start does not affect the running
        /// import.
        /// </summary>
        public void Dispose()
        {
            if (this.Settings != null && this.Settings.DeleteAfterProcess)
            {
                File.Delete(this.Settings.File);
            }
        }
    }
}
