/*
 * Serves the device pages. Most methods open their own SqlConnection from TariscopeSettings, call
 * one DAL controller (PBXs, DNRanges, Prefixes, RestrictionClasses, Routes and others) and dispose
 * the connection before returning, so the calls share no database state. Per-device parser
 * settings are kept as XML: GET_PBX_CONFIG_TYPE picks the configuration class by parser name, and
 * the Invoke methods reach the generic load and save methods for that class through reflection,
 * turning posted JSON into stored XML. Edit methods load a row by ID, change its fields and save
 * it, returning false or doing nothing when the row is missing. For table export, Sort orders the
 * loaded list, ForExport must then hold the rows, and the ITariscopeExportTable members read cells
 * by a column index that follows ColumnHeaders.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Parser.Model.FixedText;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models.Nodes;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TCX;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// The kind of a numbering plan range, as DNRange.Type holds it.
    /// </summary>
    public enum DNRangeTypeEnum
    {
        /// <summary>
        /// These numbers are the keys GetDNRangeTypes builds from the enum, so changing them
        /// changes which stored Type each label describes.
        /// </summary>
        Telephone = 0,
        IPv4 = 1,
        IPv6 = 2
    }

    /// <summary>
    /// The devices page: the node's devices as a sortable, exportable table, a device's settings
    /// and parser configuration, and its numbering plan, prefixes, restriction classes and routes.
    /// </summary>
    public partial class DevicesManager : CookieBase<PBX>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Key of the database property under which SaveTsProfile writes its JSON.
        /// </summary>
        private const string TS_PROFILE_KEY = "TSPROFILE";

        /// <summary>
        /// Header order must match the column indexes used by GetCellText and GetCellType.
        /// </summary>
        public string[] ColumnHeaders = new string[]
        {
            "Equipment",
            "Type",
            "Address",
            "Contact",
            "Telephone",
            "Email",
            "ID"
        };

        /// <summary>
        /// The wrapper is created on the first GetTableStyle or GetCellStyle call, and both methods
        /// reuse that one instance.
        /// </summary>
        public System.Lazy<ExportStyleWraper> Style { get; set; } = new System.Lazy<ExportStyleWraper>();

        /// <summary>
        /// Must be assigned before any export method that reads rows is called.
        /// </summary>
        public List<PBX> ForExport { get; set; } = null;

        public DevicesManager() : base("Devices")
        {
        }

        public override void InitColumns()
        {
            // No optional columns are registered, so all columns are always shown.
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// An unknown or empty sort column returns the list in its loaded order.
        /// </summary>
        public override List<PBX> Sort(List<PBX> list)
        {
            // SortColumnName and IsAsc come from the base class. The keys are column names, not
            // header texts. For example, "ID" with IsAsc false orders by ID from highest to
            // lowest.
            Func<PBX, object> key = SortColumnName switch
            {
                "Name" => x => x.Name,
                "Type" => x => x.PBXType,
                "Address" => x => x.Address,
                "Contact" => x => x.Contact,
                "Telephone" => x => x.Telephone,
                "Email" => x => x.Email,
                "ID" => x => x.ID,
                _ => null
            };
            if (key == null)
                return list;
            // A new list is returned in both directions. OrderBy is stable, so devices with equal
            // keys keep their loaded order.
            return IsAsc ? list.OrderBy(key).ToList() : list.OrderByDescending(key).ToList();
        }

        #region Devices

        /// <summary>
        /// The node's devices that the user may see, narrowed to those whose name, type, address,
        /// contact, telephone or e-mail holds the search text (any case).
        /// </summary>
        public List<PBX> Load(int NodeID, string Search, bool IsAdmin, Dictionary<int, bool> DevicesRules)
        {
            // All of the node's devices are loaded, then filtered in memory after the query.
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // A non-admin sees a device only when DevicesRules maps its ID to true. A null
                // dictionary, or a missing or false entry, hides it. For example, rules {5: true,
                // 6: false} keep only device 5. Null fields never match, and a blank Search keeps
                // every permitted device.
                return PBXs.Instance(connection).Load(NodeID)
                    .Where(x => IsAdmin || (DevicesRules != null && DevicesRules.TryGetValue(x.ID, out bool allowed) && allowed))
                    .Where(x => string.IsNullOrWhiteSpace(Search) ||
                        new[] { x.Name, x.PBXType, x.Address, x.Contact, x.Telephone, x.Email }
                            .Any(value => value != null && value.Contains(Search, StringComparison.OrdinalIgnoreCase)))
                    .ToList();
            }
        }

        public PBX GetDevice(int DeviceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return PBXs.Instance(connection).Details(DeviceID);
            }
        }

        /// <summary>
        /// Returns 0 when the device does not exist.
        /// </summary>
        public int GetNodeID(int DeviceID)
        {
            return GetDevice(DeviceID)?.NodeID ?? 0;
        }

        /// <summary>
        /// Only an existing device is saved; a new one is made by AddDevice.
        /// </summary>
        public bool SavePBX(PBX model)
        {
            // A null model, or one whose ID is not positive, is refused before any connection is
            // opened. Success means PBXs.Save returned a positive value.
            if (model == null || model.ID <= 0)
                return false;
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return PBXs.Instance(connection).Save(model) > 0;
            }
        }

        /// <summary>
        /// Adds a device of type "Auto" to the node and returns its new ID.
        /// </summary>
        public int AddDevice(int NodeID, string Name)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // Only NodeID and Name are set on the new PBX, and the value Save returns is
                // handed back as the new ID.
                return PBXs.Instance(connection).Save(new PBX() { NodeID = NodeID, Name = Name });
            }
        }

        public bool DeleteDevice(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return PBXs.Instance(connection).Delete(ID);
            }
        }

        public List<PBXTypesModel> GetPBXTypes()
        {
            // Comes from ParsersFactory and needs no database connection.
            return ParsersFactory.ReadPBXTypes();
        }

        public List<TelephoneCodeInfo> CountryCodes()
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return QuataRo.Tariscope.DAL.TelephoneCodes.Instance(connection).LoadCountryCodes();
            }
        }

        /// <summary>
        /// The rate plans a device may give to the subscribers it creates.
        /// </summary>
        public Dictionary<int, string> GetRatePlans()
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // Keyed by plan ID. ToDictionary throws if two plans share an ID.
                return Planes.Instance(connection).LoadDetails().ToDictionary(x => x.ID, y => y.Name);
            }
        }

        /// <summary>
        /// The rates a device may use for its internal calls.
        /// </summary>
        public Dictionary<int, string> GetRates()
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // Keyed by rate ID, with the same duplicate rule as GetRatePlans.
                return Tarifs.Instance(connection).Load().ToDictionary(x => x.ID, y => y.Name);
            }
        }

        /// <summary>
        /// Name of the main currency; empty when none is set.
        /// </summary>
        public string GetMainCurrency()
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                CurrencyNames currencies = CurrencyNames.Instance(connection);
                return currencies.Details(currencies.GetMainCurrency())?.Name ?? string.Empty;
            }
        }

        /// <summary>
        /// ID and name of the node's virtual subscribers, which a route can be billed to.
        /// </summary>
        public Dictionary<int, string> GetVirtualAbonents(int NodeID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Abonents.Instance(connection).VirtualAbonents(0, NodeID).ToDictionary(x => x.ID, y => y.AbonentName);
            }
        }

        public AddOrUpdateAbonentsResultModel ImportAbonentsFrom3CX(int DeviceID)
        {
            // The importer is disposed when the call returns or throws, and its exceptions reach
            // the caller.
            using (ExtensionsImporter importer = new ExtensionsImporter(DeviceID))
            {
                return importer.AddOrUpdateAbonents();
            }
        }

        #endregion Devices

        #region Parser configuration

        /// <summary>
        /// A null parser, or any exception while getting or asking it, is reported as false.
        /// </summary>
        public static bool IsSupportRoutes(string PBXType)
        {
            try
            {
                return ParsersFactory.GetParser(PBXType)?.IsSupported(PbxParserFeature.Routes) ?? false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Same rule as IsSupportRoutes, for the gateways feature.
        /// </summary>
        public static bool IsSupportGateways(string PBXType)
        {
            try
            {
                return ParsersFactory.GetParser(PBXType)?.IsSupported(PbxParserFeature.Gateways) ?? false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Whether the parser of that type keeps a configuration of its own.
        /// </summary>
        public static bool IsSupportConfig(string PBXType)
        {
            // Unlike IsSupportRoutes, this does not ask ParsersFactory. Only the names listed in
            // GET_PBX_CONFIG_TYPE count.
            return GET_PBX_CONFIG_TYPE(PBXType) != typeof(DevicesManager);
        }

        /// <summary>
        /// The configuration class that the parser of that name stores with its device; a parser
        /// without one gives typeof(DevicesManager).
        /// </summary>
        public static Type GET_PBX_CONFIG_TYPE(string Name)
        {
            // Names must match exactly, because a string switch is case-sensitive, and a null Name
            // falls to the default. Several names share one class; FileFormat, for example, serves
            // three.
            return Name switch
            {
                "3CX Phone System" => typeof(TCXConfiguration),
                "ASBCE" => typeof(CDRFormatASBCE),
                "Cisco IOS VoIP" => typeof(CiscoIOSConfiguration),
                "Cisco CallManager" => typeof(CUCMConfiguration),
                "Nortel Meridian 1/CS 1000" => typeof(MeridianConfiguration),
                "Unify OpenScape" => typeof(OpenScapeConfiguration),
                "Asterisk" => typeof(AsteriskConfiguration),
                "Alcatel OmniPCX Enterprise" => typeof(AlcatelConfiguration),
                "Panasonic KX-xxx" => typeof(AlcatelConfiguration),
                "Alcatel OmniPCX Office" => typeof(FileFormat),
                "Siemens Hipath 4000" => typeof(FileFormat),
                "Avaya Definity" => typeof(FileFormat),
                "Mitel MiVoice Business" => typeof(global::MitelParserConfiguration),
                "Microsoft Lync 2013" => typeof(global::MsLyncParserConfiguration),
                "SAP BCM" => typeof(global::SapBcmCdrFormat),
                "NEC NEAX/UNIVERGE" => typeof(DateConfiguration),
                "Samsung iDSC500/OfficeServ" => typeof(QuataRo.Tariscope.Parser.Samsung.Equipment2.SamsungParserConfiguration),
                "Audio Codes Mediant" => typeof(QuataRo.Tariscope.Parser.Parsers.Mediant.MediantParserStoreData),
                "Coral 6000" => typeof(QuataRo.Tariscope.Parser.Parsers.Coral6000.CoralConfiguration),
                "Ericsson MD110" => typeof(QuataRo.Tariscope.Parser.Parsers.MD110.MD110Configuration),
                _ => typeof(DevicesManager)
            };
        }

        public object GetConfigurationInvoke(int ID, Type type, string Name)
        {
            // Finds GetConfigurationGeneric by name and closes it over type. The type must be a
            // class with a public parameterless constructor, or MakeGenericMethod throws. An
            // exception inside the method arrives wrapped in TargetInvocationException.
            return this.GetType().GetMethod("GetConfigurationGeneric").MakeGenericMethod(type).Invoke(this, new object[] { ID });
        }

        /// <summary>
        /// The device's stored configuration; a device with none, or with one that does not read
        /// as T, gets a new default instance, never null.
        /// </summary>
        public T GetConfigurationGeneric<T>(int ID) where T : class, new()
        {
            // The default instance is created first, so the empty-XML return and a failed parse
            // both still give a usable object.
            T Result = new T();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                string xml = PBXs.Instance(connection).GetConfiguration(ID);
                if (string.IsNullOrWhiteSpace(xml))
                    return Result;
                try
                {
                    // FromXml is an extension method. If it throws, the error is logged and Result
                    // keeps the default instance made above.
                    Result = Result.FromXml(xml);
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }

            return Result;
        }

        public void SaveConfigurationInvoke(int ID, string Json, Type type)
        {
            // Same reflection pattern as GetConfigurationInvoke, except that
            // SaveConfigurationGeneric has no type constraints.
            this.GetType().GetMethod("SaveConfigurationGeneric").MakeGenericMethod(type).Invoke(this, new object[] { ID, Json });
        }

        /// <summary>
        /// Stores the configuration posted as JSON as the device's XML configuration, in the form
        /// the parser reads back. The 3CX page never shows the stored password, so an empty one
        /// keeps it.
        /// </summary>
        public void SaveConfigurationGeneric<T>(int ID, string Json)
        {
            T configuration = JsonConvert.DeserializeObject<T>(Json);
            // Both null and empty count as "no password". A password made of spaces is saved as
            // given. Reading the old value opens a second connection through
            // GetConfigurationGeneric before this method opens its own.
            if (configuration is TCXConfiguration tcx && string.IsNullOrEmpty(tcx.Password))
                tcx.Password = GetConfigurationGeneric<TCXConfiguration>(ID).Password;
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                PBXs.Instance(connection).SetConfiguration(ID, configuration.ToXml());
            }
        }

        /// <summary>
        /// Replaces the device's configuration with the text of the file.
        /// </summary>
        public void ImportConfiguration(int ID, string FilePath)
        {
            // The file is read before connecting, so a missing file throws without touching the
            // database. The text is stored exactly as read, without being parsed as XML.
            string configuration = File.ReadAllText(FilePath);
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                PBXs.Instance(connection).SetConfiguration(ID, configuration);
            }
        }

        public byte[] ExportConfiguration(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // The stored text is returned as UTF-8 bytes without a byte order mark.
                return Encoding.UTF8.GetBytes(PBXs.Instance(connection).GetConfiguration(ID));
            }
        }

        /// <summary>
        /// Splits the sample file into rows and each row into the fields of the record format
        /// posted as JSON, the way the fixed-text parsers read them: a zero-based start, the
        /// field cut short at the row's end, spaces trimmed. A header row is skipped.
        /// </summary>
        public List<List<string>> GetSampleDataInvoke(string FilePath, string Json)
        {
            FileFormat format = JsonConvert.DeserializeObject<FileFormat>(Json);
            // Any delimiter value not listed here splits on "\r\n".
            string delimiter = format.RowDelimiter switch
            {
                EnumRowDelimiter.CR => "\r",
                EnumRowDelimiter.LF => "\n",
                EnumRowDelimiter.LFCR => "\n\r",
                EnumRowDelimiter.NULL => "\0",
                _ => "\r\n"
            };
            // Empty pieces are dropped, so blank lines and a trailing delimiter produce no rows.
            // The whole file is read into memory.
            IEnumerable<string> rows = File.ReadAllText(FilePath).Split(delimiter).Where(row => !string.IsNullOrEmpty(row));
            // The header skip runs after empty rows are dropped, so leading blank lines do not
            // hide the real first data row.
            if (format.FirstRowContent == EnumFirstRowContent.ColumnHeaders)
                rows = rows.Skip(1);

            // Example: row "  ABC  12345" has 12 characters. A field with StartPos 2 and Length 5
            // gives "ABC" after trimming. StartPos 7 with Length 10 is cut to 5 characters,
            // "12345". StartPos 20, or Length 0, gives an empty string. Each row yields one string
            // per field, in field order.
            return rows.Select(row => format.Fields.Select(field =>
                field.Length > 0 && field.StartPos < row.Length
                    ? row.Substring(field.StartPos, Math.Min(field.Length, row.Length - field.StartPos)).Trim()
                    : string.Empty).ToList()).ToList();
        }

        /// <summary>
        /// The limits for real-time calls (duration, cost, balance, number pattern, whether
        /// limiting is on), kept as one property of the database.
        /// </summary>
        public void SaveTsProfile(int Duration, decimal Cost, decimal Balance, string Pattern, bool Limiting)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // The values are serialized from an anonymous object, so the JSON names are
                // exactly Duration, Cost, Balance, Pattern and Limiting. Whatever reads the
                // profile back depends on those names.
                QuataRo.Tariscope.DAL.Properties.SetProperty(connection, TS_PROFILE_KEY,
                    JsonConvert.SerializeObject(new { Duration, Cost, Balance, Pattern, Limiting }), "TS profile for realtime calls");
            }
        }

        /// <summary>
        /// Real-time 3CX calls are handled inside this server by TCXBackgroundWorkersHostedService,
        /// which is always registered, so there is no separate service to install.
        /// </summary>
        public bool IsInstalledRCXService()
        {
            return true;
        }

        /// <summary>
        /// Sets the real-time options in the device's 3CX configuration and keeps the rest of it.
        /// The configuration holds no option for internal calls, so DropInternal is not stored.
        /// </summary>
        public void Set3CXRealtimeConfiguration(int DeviceID, bool Monitor, bool AutoCreate, bool Update, bool DropInternal, bool DropUnknown)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                PBXs pbxs = PBXs.Instance(connection);
                // With no stored XML, the other settings keep their defaults. Unlike
                // GetConfigurationGeneric, a FromXml failure here is not caught and reaches the
                // caller.
                TCXConfiguration configuration = new TCXConfiguration();
                string xml = pbxs.GetConfiguration(DeviceID);
                if (!string.IsNullOrWhiteSpace(xml))
                    configuration = configuration.FromXml(xml);
                configuration.MonitorActiveCalls = Monitor;
                configuration.AutoCreateAbonents3CX = AutoCreate;
                configuration.SyncAbonentData = Update;
                configuration.DropUnknownAuthCodes = DropUnknown;
                pbxs.SetConfiguration(DeviceID, configuration.ToXml());
            }
        }

        #endregion Parser configuration

        #region Numbering plan

        /// <summary>
        /// The keys are the enum's int values 0, 1 and 2, and the display texts come from the
        /// caller.
        /// </summary>
        public Dictionary<int, string> GetDNRangeTypes(string tel, string ip4, string ip6)
        {
            return new Dictionary<int, string>()
            {
                {(int)DNRangeTypeEnum.Telephone, tel },
                {(int)DNRangeTypeEnum.IPv4, ip4 },
                {(int)DNRangeTypeEnum.IPv6, ip6 }
            };
        }

        public List<DNRange> GetDNRanges(int DeviceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return DNRanges.Instance(connection).Load(DeviceID);
            }
        }

        public DNRange GetDNRange(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return DNRanges.Instance(connection).Details(ID);
            }
        }

        public int AddDNRange(int DeviceID, int Type, string Name, string From, string To)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // DNRanges.Add takes Name before Type, the reverse of this method's parameters.
                return DNRanges.Instance(connection).Add(DeviceID, Name, Type, From, To);
            }
        }

        public bool EditDNRange(int ID, int DeviceID, int Type, string Name, string From, string To)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                DNRanges controller = DNRanges.Instance(connection);
                // Every editable field is overwritten, including PBXID, which can move the range
                // to another device. Returns false for an unknown ID, otherwise the DAL Save
                // result.
                DNRange item = controller.Details(ID);
                if (item == null)
                    return false;
                item.PBXID = DeviceID;
                item.Type = Type;
                item.Name = Name;
                item.FromStr = From;
                item.ToStr = To;
                return controller.Save(item);
            }
        }

        public bool DeleteDNRange(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return DNRanges.Instance(connection).Delete(ID);
            }
        }

        #endregion Numbering plan

        #region Prefixes

        public List<Prefix> GetPrefixes(int DeviceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Prefixes.Instance(connection).Load(DeviceID);
            }
        }

        public Prefix GetPrefix(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Prefixes.Instance(connection).Details(ID);
            }
        }

        /// <summary>
        /// Direction 1 is incoming. A missing start or end date is stored as the 1900 and 3000
        /// bounds, and a missing number length as 0.
        /// </summary>
        public int AddPrefix(int DeviceID, string Name, string Code, string ReplaceTo, int ProviderID, int Direction, bool IsSaved, bool IsMask, DateTime? From, DateTime? To, int? Length)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                // Direction is reduced to a flag: only 1 is incoming, so Direction 2 or 0 is
                // stored as outgoing.
                return Prefixes.Instance(connection).Add(DeviceID, Name, Code, ReplaceTo, ProviderID, IsMask, Length ?? 0,
                    From ?? new DateTime(1900, 1, 1), To ?? new DateTime(3000, 1, 1), Direction == 1, IsSaved);
            }
        }

        public bool EditPrefix(int ID, string Name, string Code, string ReplaceTo, int ProviderID, int Direction, bool IsSaved, bool IsMask, DateTime? From, DateTime? To, int? Length)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Prefixes controller = Prefixes.Instance(connection);
                // Same defaults as AddPrefix, so a date cleared in the editor is stored as the
                // wide bound rather than keeping the old date.
                Prefix item = controller.Details(ID);
                if (item == null)
                    return false;
                item.Name = Name;
                item.Code = Code;
                item.ReplaceTo = ReplaceTo;
                item.ProviderID = ProviderID;
                item.IsIncoming = Direction == 1;
                item.IsSaved = IsSaved;
                item.IsMask = IsMask;
                item.FromDate = From ?? new DateTime(1900, 1, 1);
                item.ToDate = To ?? new DateTime(3000, 1, 1);
                item.NumberLength = Length ?? 0;
                return controller.Save(item);
            }
        }

        public bool DeletePrefix(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Prefixes.Instance(connection).Delete(ID);
            }
        }

        #endregion Prefixes

        #region Restriction classes

        /// <summary>
        /// Key 0 is the "all categories" entry, followed by every category.
        /// </summary>
        public Dictionary<int, string> GetCategories(string AllCategoriesName)
        {
            // Key 0 is added first. Categories are written with the indexer, so a category whose
            // ID is 0 would replace the all-categories text instead of throwing.
            var result = new Dictionary<int, string>
            {
                { 0, AllCategoriesName }
            };
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (Category category in Categories.Instance(connection).Load())
                {
                    result[category.ID] = category.Name;
                }
            }
            return result;
        }

        /// <summary>
        /// Every restriction group with the device's classes in it; each class names its
        /// categories from the given ID and name list.
        /// </summary>
        public List<RestrictionClassesModel> GetRestrictClasses(int DeviceID, Dictionary<int, string> Categories)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                RestrictionClasses controller = RestrictionClasses.Instance(connection);
                List<RestrictionClassItem> classes = controller.ListRestrictionClasses(DeviceID);
                // Groups come from RestrictionGroupDetails, so a group with none of this device's
                // classes still appears, with empty Elements. A class whose GroupID matches no
                // group is not shown. Category names follow the order of the given dictionary, and
                // IsCategorySet tests each of its keys, including 0 from GetCategories.
                return controller.RestrictionGroupDetails().Select(group => new RestrictionClassesModel()
                {
                    ID = group.ID,
                    Name = group.Name,
                    Elements = classes.Where(x => x.GroupID == group.ID).Select(x => new RestrictionClassesElementModel()
                    {
                        ID = x.ID,
                        Name = x.Description,
                        Class = x.RestrictClass,
                        Categories = string.IsNullOrEmpty(x.CategoriesList) ? string.Empty :
                            string.Join(", ", Categories.Where(c => x.IsCategorySet(c.Key)).Select(c => c.Value))
                    }).ToList()
                }).ToList();
            }
        }

        public int AddRestrictionGroup(string Name)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return RestrictionClasses.Instance(connection).AddRestrictionGroup(Name);
            }
        }

        public bool EditRestrictionGroup(int ID, string Name)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return RestrictionClasses.Instance(connection).SaveRestrictionGroup(ID, Name);
            }
        }

        public bool DeleteRestrictionGroup(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return RestrictionClasses.Instance(connection).DeleteRestrictionGroup(ID);
            }
        }

        /// <summary>
        /// Adds the device's class to the group, then gives it its name and class code.
        /// </summary>
        public int AddRestricitonClass(int DeviceID, int GroupID, string Name, string Class)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                RestrictionClasses controller = RestrictionClasses.Instance(connection);
                // AddRestrictionClass takes only the device and group, so the new class is looked
                // up by its ID and then named. If it cannot be found, the ID is still returned and
                // the class stays unnamed.
                int id = controller.AddRestrictionClass(DeviceID, GroupID);
                RestrictionClassItem item = FindRestrictionClass(controller, DeviceID, id);
                if (item != null)
                {
                    item.Description = Name;
                    item.RestrictClass = Class;
                    controller.Save(item);
                }
                return id;
            }
        }

        /// <summary>
        /// False when the device has no class of that ID.
        /// </summary>
        public bool EditRestrictionClass(int DeviceID, int ID, string Name, string Class)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                RestrictionClasses controller = RestrictionClasses.Instance(connection);
                // The lookup goes through the device's own class list, so an ID that belongs to
                // another device is treated as missing.
                RestrictionClassItem item = FindRestrictionClass(controller, DeviceID, ID);
                if (item == null)
                    return false;
                item.Description = Name;
                item.RestrictClass = Class;
                return controller.Save(item);
            }
        }

        public bool DeleteRestrictionClass(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return RestrictionClasses.Instance(connection).DeleteRestrictionClass(ID);
            }
        }

        /// <summary>
        /// The class's category IDs, comma separated as stored; empty when the device has no class
        /// of that ID.
        /// </summary>
        public string GetCategoriesForClass(int DeviceID, int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return FindRestrictionClass(RestrictionClasses.Instance(connection), DeviceID, ID)?.CategoriesList ?? string.Empty;
            }
        }

        /// <summary>
        /// Stores the comma-separated category IDs as the class's categories.
        /// </summary>
        public void SaveCategoriesForClass(int DeviceID, int ID, string Categories)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                RestrictionClasses controller = RestrictionClasses.Instance(connection);
                // A missing class is ignored without a result. A null Categories value clears the
                // list.
                RestrictionClassItem item = FindRestrictionClass(controller, DeviceID, ID);
                if (item == null)
                    return;
                item.CategoriesList = Categories ?? string.Empty;
                controller.Save(item);
            }
        }

        private static RestrictionClassItem FindRestrictionClass(RestrictionClasses controller, int DeviceID, int ID)
        {
            // Loads all of the device's classes on every call and returns the first with a
            // matching ID, or null.
            return controller.ListRestrictionClasses(DeviceID).FirstOrDefault(x => x.ID == ID);
        }

        #endregion Restriction classes

        #region Routes and gateways

        /// <summary>
        /// The device's route tree (the all-routes row, each route with its trunks) and gateway
        /// list (the all-gateways row and each gateway); a part whose head row is missing stays
        /// null.
        /// </summary>
        public RoutesGatewaysTableModel GetRoutesAndGateways(int DeviceID)
        {
            // The connection is closed before the tree is built, and all grouping below works on
            // this one list.
            List<Route> items;
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                items = Routes.Instance(connection).Load(DeviceID);
            }

            var result = new RoutesGatewaysTableModel();
            // Only the first AllRoutes row is the head. Routes are ordered by fd, and each route
            // gets the trunks with the same fd, ordered by Trunk. A trunk whose fd matches no
            // route is not shown.
            Route headRoute = items.FirstOrDefault(x => x.ItemType == Route.RouteTypeEnum.AllRoutes);
            if (headRoute != null)
            {
                result.AllRoutes = new RoutesTableModel() { HeadRoute = headRoute };
                foreach (Route route in items.Where(x => x.ItemType == Route.RouteTypeEnum.Route).OrderBy(x => x.fd))
                {
                    var node = new RouteTableModel() { Route = route };
                    node.Trunks.AddRange(items.Where(x => x.ItemType == Route.RouteTypeEnum.Trunk && x.fd == route.fd).OrderBy(x => x.Trunk));
                    result.AllRoutes.Routes.Add(node);
                }
            }
            Route headGateway = items.FirstOrDefault(x => x.ItemType == Route.RouteTypeEnum.AllGateways);
            if (headGateway != null)
            {
                result.AllGateways = new GatewaysTableModel() { HeadGateway = headGateway };
                // Gateways are ordered as text, so "10" comes before "9".
                result.AllGateways.Gateways.AddRange(items.Where(x => x.ItemType == Route.RouteTypeEnum.Gateway).OrderBy(x => x.Gateway));
            }
            return result;
        }

        public Route GetRoute(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Routes.Instance(connection).Details(ID);
            }
        }

        /// <summary>
        /// Adds every route, trunk and gateway that the device's calls name as their originator
        /// or terminator ("L" + route + trunk, "G" + gateway) and the device does not have yet.
        /// </summary>
        public void DetectRoutes(int DeviceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var lines = new List<string>();
                // @pbxid serves both halves of the query. UNION also removes values repeated
                // across the two columns.
                using (SqlCommand command = MSSQL.NewQuery(connection, "SELECT DISTINCT Originator FROM dbo.Calls WHERE PBXID=@pbxid UNION SELECT DISTINCT Terminator FROM dbo.Calls WHERE PBXID=@pbxid"))
                {
                    command.Parameters.AddWithValue("@pbxid", DeviceID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // NULLs are skipped. Values are trimmed after the query, so two rows
                            // that differ only in padding can both arrive. The sets below make
                            // such repeats harmless.
                            if (!reader.IsDBNull(0))
                                lines.Add(reader.GetString(0).Trim());
                        }
                    }
                }

                Routes controller = Routes.Instance(connection);
                List<Route> existing = controller.Load(DeviceID);
                // These sets hold what the device already has. HashSet.Add returns false for a
                // member already present, which stops duplicates both against the database and
                // within this run.
                var routes = new HashSet<int>(existing.Where(x => x.ItemType == Route.RouteTypeEnum.Route).Select(x => x.fd));
                var trunks = new HashSet<(int, int)>(existing.Where(x => x.ItemType == Route.RouteTypeEnum.Trunk).Select(x => (x.fd, x.Trunk)));
                var gateways = new HashSet<string>(existing.Where(x => x.ItemType == Route.RouteTypeEnum.Gateway).Select(x => x.Gateway));

                foreach (string line in lines)
                {
                    // A line qualifies when it starts with Route.TrunkPrefix, has at least four
                    // characters, and every character after the first is a digit. Exactly four
                    // characters adds only the route; a longer line also adds the trunk, with
                    // Route.GetRoute and Route.GetTrunk taking the numbers from the line.
                    if (line.StartsWith(Route.TrunkPrefix) && line.Length >= 4 && line.Skip(1).All(char.IsDigit))
                    {
                        int route = Route.GetRoute(line);
                        if (routes.Add(route))
                            controller.Add(DeviceID, route);
                        if (line.Length > 4 && trunks.Add((route, Route.GetTrunk(line))))
                            controller.Add(DeviceID, route, Route.GetTrunk(line));
                    }
                    else if (line.StartsWith(Route.GatewayPrefix) && line.Length > 1 && gateways.Add(line.Substring(1)))
                    {
                        controller.AddGateway(DeviceID, line.Substring(1));
                    }
                }
            }
        }

        public int AddRoute(int DeviceID, int Route, int Provider1, int Provider2, string AccessCode, string Description)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Routes controller = Routes.Instance(connection);
                // SaveRouteSettings reloads the new row by ID. If the row cannot be reloaded, it
                // keeps only its number, and the ID is still returned.
                int id = controller.Add(DeviceID, Route);
                SaveRouteSettings(controller, id, Provider1, Provider2, AccessCode, Description);
                return id;
            }
        }

        /// <summary>
        /// Adds trunk number Route under the route RouteID.
        /// </summary>
        public int AddTrunk(int DeviceID, int RouteID, int Route, int Provider1, int Provider2, string AccessCode, string Description)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Routes controller = Routes.Instance(connection);
                // The trunk is attached by the parent's fd, not by RouteID. An unknown parent
                // returns 0 without adding anything.
                Route parent = controller.Details(RouteID);
                if (parent == null)
                    return 0;
                int id = controller.Add(DeviceID, parent.fd, Route);
                SaveRouteSettings(controller, id, Provider1, Provider2, AccessCode, Description);
                return id;
            }
        }

        public int AddGateway(int DeviceID, string Gateway, int Provider1, int Provider2, string AccessCode, string Description)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Routes controller = Routes.Instance(connection);
                int id = controller.AddGateway(DeviceID, Gateway);
                SaveRouteSettings(controller, id, Provider1, Provider2, AccessCode, Description);
                return id;
            }
        }

        /// <summary>
        /// Sets the providers, access code and description; a route number or gateway given in
        /// Route renumbers the item too.
        /// </summary>
        public bool EditRoute(int RouteID, string Route, int Provider1, int Provider2, string AccessCode, string Description)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Routes controller = Routes.Instance(connection);
                Route item = controller.Details(RouteID);
                if (item == null)
                    return false;
                // An empty Route leaves the number or gateway as it is. SaveRouteSettings then
                // reads the row again by ID instead of reusing item.
                if (!string.IsNullOrEmpty(Route))
                    controller.SaveItem(item, Route);
                return SaveRouteSettings(controller, RouteID, Provider1, Provider2, AccessCode, Description);
            }
        }

        public void EditRouteTariffication(int RouteID, int AbonentID, bool IsRemote, string Code)
        {
            // These three edits go through UpdateRoute, which loads the row, applies the lambda
            // and saves it. An unknown ID does nothing and reports nothing.
            UpdateRoute(RouteID, route =>
            {
                route.AbonentID = AbonentID;
                route.IsRemoteCabinet = IsRemote;
                route.RemoteCode = Code;
            });
        }

        public void EditRouteRestriciotn(int RouteID, decimal Credit, int CreditType, string Hardware)
        {
            UpdateRoute(RouteID, route =>
            {
                route.Credit = Credit;
                route.CreditType = CreditType;
                route.HardwareID = Hardware;
            });
        }

        /// <summary>
        /// A PBX ID of 0 or less unlinks the route from any other device.
        /// </summary>
        public void EditRouteNetwork(int RouteID, int PBXID, int CallType)
        {
            UpdateRoute(RouteID, route =>
            {
                // PBXID 0 or -1 stores null, while PBXID 7 links the route to device 7.
                route.LinkedPBXID = PBXID > 0 ? PBXID : (int?)null;
                route.CallType = CallType;
            });
        }

        public bool DeleteRoute(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Routes.Instance(connection).Delete(ID);
            }
        }

        /// <summary>
        /// Description is stored in the row's Name. The Save result is ignored, so true only means
        /// the row was found.
        /// </summary>
        private static bool SaveRouteSettings(Routes controller, int ID, int Provider1, int Provider2, string AccessCode, string Description)
        {
            Route item = controller.Details(ID);
            if (item == null)
                return false;
            item.CallProviderID = Provider1;
            item.CallProviderID2 = Provider2;
            item.AccessCode = AccessCode;
            item.Name = Description;
            controller.Save(item);
            return true;
        }

        /// <summary>
        /// Opens its own connection, applies change to the loaded row, then saves. Nothing is saved
        /// for an unknown ID.
        /// </summary>
        private static void UpdateRoute(int RouteID, Action<Route> change)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Routes controller = Routes.Instance(connection);
                Route item = controller.Details(RouteID);
                if (item == null)
                    return;
                change(item);
                controller.Save(item);
            }
        }

        #endregion Routes and gateways

        #region Excel

        public ExportTo Format { get; set; }

        public int ColumnsCount { get => ColumnHeaders.Length; }

        public int RowsCount { get => ForExport.Count; }

        public System.Type GetCellType(int row, int column)
        {
            // Only the ID column is reported as int, whatever the row. The text for that cell
            // still comes from ID.ToString() in GetCellText.
            if (column == 6) return typeof(int);
            return typeof(string);
        }

        public string GetColumnName(int column)
        {
            // An index outside 0 to 6 throws IndexOutOfRangeException from the array.
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            // Sizes are fixed: every column is 200, every row 20 and the header 30, in whatever
            // unit the exporter uses.
            return 200;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            // Every column and row is visible, which matches InitColumns registering no optional
            // columns.
            return true;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        public string GetCellText(int row, int column)
        {
            // Null fields export as empty text. An unknown column index also gives empty text
            // rather than throwing, unlike GetColumnName.
            switch (column)
            {
                case 0: return ForExport[row].Name ?? "";
                case 1: return ForExport[row].PBXType ?? "";
                case 2: return ForExport[row].Address ?? "";
                case 3: return ForExport[row].Contact ?? "";
                case 4: return ForExport[row].Telephone ?? "";
                case 5: return ForExport[row].Email ?? "";
                case 6: return ForExport[row].ID.ToString();

                default: return "";
            }
        }

        public ExportStyle GetTableStyle()
        {
            // The first access creates the ExportStyleWraper through Lazy, and later calls reuse
            // it.
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 is the header row and gets the head style.
            return (row == -1) ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        }

        #endregion Excel
    }
}
