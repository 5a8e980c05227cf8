/*
 * Manages the observer profiles, which are JSON files in the observers configuration folder. It
 * reads them into two caches, one for the menu and one for the status table, and lets callers
 * create profiles, edit their mediation scripts and export the table. Update builds the table
 * cache from the files and the equipment records once. On each call it copies the live status from
 * the registered items and works out the real and predicted call intervals. The create methods
 * write a new file and then call DropCache, so the next LoadObserversForMenu or Update reads the
 * folder again. GetAll, GetObserverNames, IsRemoteObserver and the export members read whatever
 * Update last cached.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Models.Observers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.DataSource.Radius;
using AsteriskAmiSourceSettings = QuataRo.Tariscope.WebAdministration.Models.CallExport.AsteriskAmiSourceSettings;
using QuataRo.Tariscope.DataSource.WebServicesOXO;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Share;
using Microsoft.Data.SqlClient;
using System.Data.Common;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ObserverServerManager : CookieBase<ObserverServerItem>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Maps a data source display name to its settings type. The string match is exact and
        /// case-sensitive, so any other spelling or an unknown name yields
        /// typeof(ObserverServerManager).
        /// </summary>
        public static Type GET_OBSERVER_CONFIG_TYPE(string Name)
        {
            return Name switch
            {
                "File" => typeof(FileClientSourceSettings),
                "FTP Client" => typeof(FtpClientSourceSettings),
                "FTP Server" => typeof(FtpServerSourceSettings),
                "Microsoft Lync" => typeof(MsLyncSettings),
                "MsSql" => typeof(MsSqlClientSourceSettings),
                "MySql" => typeof(MySqlClientSourceSettings),
                "Rlogin client" => typeof(RLoginClientSourceSettings),
                "Serial port" => typeof(SerialSourceSettings),
                "SFTP Client" => typeof(SftpClientSourceSettings),

                #region Webservices
                "Asterisk AMI" => typeof(AsteriskAmiSourceSettings),
                "Alcatel OXO" => typeof(WebServiceSourceSettings),
                "Radius" => typeof(RadiusAccountingSourceSettings),
                #endregion
                "SFTP Server" => typeof(SFtpServerSourceSettings),
                "SSH Client" => typeof(SSHClientSourceSettings),
                "TCP Client" => typeof(TCPClientSourceSettings),
                "TCP" => typeof(TCPServerSourceSettings),
                "UDP" => typeof(UDPServerSourceSettings),
                _ => typeof(ObserverServerManager)
            };
        }

        /// <summary>
        /// Menu cache filled by LoadObserversForMenu; null means it is not loaded yet. DropCache
        /// resets it.
        /// </summary>
        private List<ObserverMenuItem>? MenuObservers;
        /// <summary>
        /// Status table cache filled by Update and read by the export members, search helpers and
        /// name checks; null means Update has not built it since the last DropCache.
        /// </summary>
        private List<ObserverServerItem>? AllObservers;

        /// <summary>
        /// Passes "Observers" to the CookieBase constructor.
        /// </summary>
        public ObserverServerManager() :
            base("Observers")
        {

        }

        /// <summary>
        /// Builds the menu list from every JSON file in the observers folder on the first call,
        /// then returns the cached list until DropCache clears it.
        /// </summary>
        public List<ObserverMenuItem> LoadObserversForMenu()
        {
            if (MenuObservers == null)
            {
                try
                {
                    // The list is assigned before the folder is read, so a folder error still
                    // leaves an empty, non-null cache that later calls return as is.
                    MenuObservers = new List<ObserverMenuItem>();
                    var di = new DirectoryInfo(TariscopeSettings.Configurations.ObserversConfigPath);
                    foreach (var fi in di.GetFiles("*.json"))
                    {
                        // A file that fails to load or parse is logged and skipped, so one bad
                        // profile does not hide the others.
                        try
                        {
                            var config = ConfigurationLoader.Load<ObserverConfiguration>(fi.FullName);
                            if (config == null)
                            {
                                Logger.Status("Cannot load observer - configuration is nothing.");
                                continue;
                            }

                            // Each file costs its own database connection through GetDeviceInfo.
                            // When the equipment record is missing, the type stays blank.
                            var info = GetDeviceInfo(config.EquipmentId);
                            var type = info == null ? "" : info.Type;

                            // The display name is the file name with '-', apostrophes and
                            // backticks turned into spaces, for example "Main-PBX.json" becomes
                            // "Main PBX". Realtime support is looked up only when the device type
                            // is not blank.
                            MenuObservers.Add(new ObserverMenuItem()
                            {
                                Name = Path.GetFileNameWithoutExtension(fi.FullName).Replace("-", " ").Replace("'"," ").Replace("`"," "),
                                IsSupportRealtime = !string.IsNullOrWhiteSpace(type) ? DevicesManager.IsSupportRealtime(type) : false,
                                IsRemote = config.IsRemote
                            });
                        }
                        catch (Exception ex)
                        {
                            Logger.Error($"Unable to load observer information from file: '{fi.Name}'. Message: " + ex.Message);
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }

            return MenuObservers;
        }

        public List<ObserverServerItem> GetAll()
        {
            return AllObservers ?? new List<ObserverServerItem>();
        }

        /// <summary>
        /// Returns the status table. The profile list is built from the files and equipment records
        /// only while the cache is empty. Live fields are then copied from the matching registered
        /// item, and both intervals are worked out again on every call.
        /// </summary>
        public List<ObserverServerItem> Update(List<ObserverServerItem> registered)
        {
            if (AllObservers == null)
            {
                try
                {
                    // Assigned first, so AllObservers is non-null after this method even when
                    // loading fails partway.
                    AllObservers = new List<ObserverServerItem>();
                    using (var conn = TariscopeSettings.Connection.GetConnection())
                    {
                        // All equipment records are loaded once over a single connection and
                        // matched in memory for each profile.
                        var loaded = new PBXs(conn).Load();

                        var di = new DirectoryInfo(TariscopeSettings.Configurations.ObserversConfigPath);
                        foreach (var fi in di.GetFiles("*.json"))
                        {
                            try
                            {
                                var config = ConfigurationLoader.Load<ObserverConfiguration>(fi.FullName);
                                if (config == null)
                                {
                                    Logger.Status("Cannot load observer - configuration is nothing.");
                                    continue;
                                }

                                // A profile whose EquipmentId matches no record still gets a row,
                                // with "-" as its equipment name and type.
                                var pbx = loaded.FirstOrDefault(x => x.ID == config.EquipmentId);
                                AllObservers.Add(new ObserverServerItem() {
                                    ProfileName = Path.GetFileNameWithoutExtension(fi.FullName),
                                    IsRemote = config.IsRemote,
                                    EquipmentId = config.EquipmentId,
                                    PbxName = pbx?.Name ?? "-",
                                    PbxType = pbx?.PBXType ?? "-"
                                });
                            }
                            catch (Exception ex)
                            {
                                Logger.Error($"Unable to load observer configuration from file: '{fi.Name}'. Message: " + ex.Message);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }

            foreach (var item in AllObservers)
            {
                // Items are matched by ProfileName and the first match wins. Profiles with no
                // registered entry keep their old status values.
                var reg = registered.FirstOrDefault(x => x.ProfileName == item.ProfileName);
                if (reg != null)
                {
                    item.IsDatabaseConnected = reg.IsDatabaseConnected;
                    item.IsDatasourceConnected = reg.IsDatasourceConnected;
                    item.LastCall = reg.LastCall;
                    item.LastCDR = reg.LastCDR;
                    item.Start = reg.Start;
                    item.IsOnline = reg.IsOnline;
                }
            }

            // Each observer runs one database query through GetPredictedInterval, so the cost of
            // this step grows with the number of profiles.
            AllObservers.ForEach(x => {
                x.RealCallsInterval = GetRealInterval(x);
                x.PredictedCallsInterval = GetPredictedInterval(x);
            });

            return AllObservers;
        }

        /// <summary>
        /// Returns an empty list, not null, when the table cache is not loaded.
        /// </summary>
        public List<string> GetObserverNames() => AllObservers?.Select(x => x.ProfileName).ToList() ?? new List<string>();

        /// <summary>
        /// Returns false both for a non-remote profile and for a name that is not in the cache.
        /// </summary>
        public bool IsRemoteObserver(string ProfileName)
        {
            return AllObservers?.FirstOrDefault(x => x.ProfileName == ProfileName)?.IsRemote ?? false;
        }

        /// <summary>
        /// Column keys of the status table mapped to their default visibility: name, state, last
        /// CDR, calls and both intervals are shown at first, and the others are hidden.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>()
            {
                {"name", true },
                {"state", true },
                {"uptime", false },
                {"pbx", false },
                {"type", false },
                {"cdr", true },
                {"calls", true },
                {"db", false },
                {"ds", false },
                {"rci", true },
                {"pci", true },
                {"rem", false }
            };
        }

        /// <summary>
        /// Sorts by the column name in SortColumnName, in the order that IsAsc gives. An unknown
        /// name returns the list unchanged. "Predicted" and "Real" sort by the integer intervals,
        /// where -1 means unknown and so sorts before any real value when ascending.
        /// </summary>
        public override List<ObserverServerItem> Sort(List<ObserverServerItem> list)
        {
            switch (SortColumnName)
            {
                case nameof(ObserverServerItem.ProfileName): return IsAsc ? list.OrderBy(item => item.ProfileName).ToList() : list.OrderByDescending(item => item.ProfileName).ToList();
                case "State": return IsAsc ? list.OrderBy(item => item.IsOnline).ToList() : list.OrderByDescending(item => item.IsOnline).ToList();
                case "PBXName": return IsAsc ? list.OrderBy(item => item.PbxName).ToList() : list.OrderByDescending(item => item.PbxName).ToList();
                case "PBXType": return IsAsc ? list.OrderBy(item => item.PbxType).ToList() : list.OrderByDescending(item => item.PbxType).ToList();
                case "LastCdrDate": return IsAsc ? list.OrderBy(item => item.LastCDR).ToList() : list.OrderByDescending(item => item.LastCDR).ToList();
                case "LastCallDate": return IsAsc ? list.OrderBy(item => item.LastCall).ToList() : list.OrderByDescending(item => item.LastCall).ToList();
                case nameof(ObserverServerItem.IsDatabaseConnected): return IsAsc ? list.OrderBy(item => item.IsDatabaseConnected).ToList() : list.OrderByDescending(item => item.IsDatabaseConnected).ToList();
                case "IsDataSourceConnected": return IsAsc ? list.OrderBy(item => item.IsDatasourceConnected).ToList() : list.OrderByDescending(item => item.IsDatasourceConnected).ToList();
                case "Predicted": return IsAsc ? list.OrderBy(item => item.PredictedCallsInterval).ToList() : list.OrderByDescending(item => item.PredictedCallsInterval).ToList();
                case "Real": return IsAsc ? list.OrderBy(item => item.RealCallsInterval).ToList() : list.OrderByDescending(item => item.RealCallsInterval).ToList();
                case nameof(ObserverServerItem.IsRemote): return IsAsc ? list.OrderBy(item => item.IsRemote).ToList() : list.OrderByDescending(item => item.IsRemote).ToList();
                default: return list;
            }
        }

        /// <summary>
        /// A blank or whitespace search returns the input list itself. Otherwise it keeps items
        /// whose profile name, equipment name or equipment type contains the text, ignoring case;
        /// for example "mai" matches "Main PBX".
        /// </summary>
        public List<ObserverServerItem> Search(List<ObserverServerItem> list, string Search)
        {
            if (string.IsNullOrWhiteSpace(Search))
            {
                return list;
            }

            var result = new List<ObserverServerItem>();

            string lowStr = Search.ToLower();

            foreach (var item in list)
            {
                if (item.ProfileName.ToLower().Contains(lowStr) || item.PbxName.ToLower().Contains(lowStr) || item.PbxType.ToLower().Contains(lowStr))
                {
                    result.Add(item);
                }
            }

            return result;
        }

        /// <summary>
        /// Returns false when the name is already a cached profile or does not make a plain file
        /// name in the observers folder; otherwise it writes an empty configuration. It relies on
        /// AllObservers having been filled by Update.
        /// </summary>
        public bool CreateObserver(string Name)
        {
            if (AllObservers.Any(x => x.ProfileName == Name))
            {
                return false;
            }
            if (!TryGetProfilePath(Name, out var profilePath))
            {
                return false;
            }
            ConfigurationLoader.Save(profilePath, new ObserverConfiguration());

            // Clearing both caches makes the new file appear on the next LoadObserversForMenu or
            // Update.
            DropCache();

            return true;
        }

        /// <summary>
        /// Names the new profile after the equipment, or "&lt;empty&gt;" when no record has this
        /// ID, and links the profile to that equipment. Returns the name that was used.
        /// </summary>
        public string CreateObserver(int ID)
        {
            string? EquipmentName = "";

            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                EquipmentName = PBXs.Instance(conn).Details(ID)?.Name ?? "<empty>";
            }

            // A taken name gets the first free numeric suffix, for example "Main PBX" becomes
            // "Main PBX1", or "Main PBX2" if that is taken too.
            if (AllObservers.Any(x => x.ProfileName == EquipmentName))
            {
                EquipmentName = IndexedName(EquipmentName);
            }

            // GetProfilePath throws ArgumentException when the equipment name contains path parts,
            // and in that case no file is written.
            ConfigurationLoader.Save(GetProfilePath(EquipmentName), new ObserverConfiguration()
            {
                EquipmentId = ID
            });

            DropCache();

            return EquipmentName;
        }

        /// <summary>
        /// Imports a configuration under the given name, renamed with a numeric suffix when the
        /// name is taken. Returns the final profile name.
        /// </summary>
        public string CreateObserver(string ProfileName, string Configuration, bool InXml = false)
        {
            if (AllObservers.Any(x => x.ProfileName == ProfileName))
            {
                ProfileName = IndexedName(ProfileName);
            }

            ObserverConfiguration? config = null;
            if (InXml)
            {
                // Only the XML import calls Encrypt; the JSON text is deserialized and saved as
                // given.
                config = new ObserverConfiguration().FromXml(Configuration);
                config.Encrypt();
            }
            else
            {
                config = JsonConvert.DeserializeObject<ObserverConfiguration>(Configuration);
            }

            ConfigurationLoader.Save(GetProfilePath(ProfileName), config);

            DropCache();

            return ProfileName;
        }

        /// <summary>
        /// Clears both caches so that the next reads rebuild them from disk. The create methods
        /// call it after saving.
        /// </summary>
        public void DropCache()
        {
            MenuObservers = null;
            AllObservers = null;
        }

        public List<StreamDataSource> GetAllDataSources()
        {
            return DataSourceFactory.GetAll().ToList();
        }

        /// <summary>
        /// Opens its own connection and returns null when no equipment record has this ID.
        /// </summary>
        public DeviceInfoModel? GetDeviceInfo(int id)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var pbx = PBXs.Instance(conn).Details(id);
                if (pbx != null)
                {
                    return new DeviceInfoModel()
                    {
                        ID = pbx.ID,
                        NodeID = pbx.NodeID,
                        Name = pbx.Name,
                        Type = pbx.PBXType
                    };
                }
            }
            return null;
        }

        /// <summary>
        /// Groups the devices by node for a picker. IsAllowed is true only for the device whose ID
        /// equals selected; the default 0 matches no device unless one has ID 0.
        /// </summary>
        public List<AllowedNodeModel> GetDevices(int selected = 0)
        {
            var list = new List<AllowedNodeModel>();

            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var node in QuataRo.Tariscope.DAL.Nodes.Instance(conn).Load())
                {
                    var item = new AllowedNodeModel()
                    {
                        ID = node.ID,
                        NodeName = node.Name
                    };

                    // Devices are loaded once per node, so this makes one query for the nodes plus
                    // one for each node, all on one connection.
                    foreach (var device in PBXs.Instance(conn).Load(node))
                    {
                        item.AllowedDevices.Add(new AllowedDeviceModel()
                        {
                            ID = device.ID,
                            NodeID = node.ID,
                            DeviceName = device.Name,
                            IsAllowed = selected == device.ID
                        });
                    }

                    list.Add(item);
                }
            }

            return list;
        }

        /// <summary>
        /// Lists the script files, keyed by full path with the bare file name as the value: files
        /// in the scripts folder go into Root and files one level down go into Folders, grouped by
        /// subfolder name. Deeper folders are not read, and a missing scripts folder gives an empty
        /// model.
        /// </summary>
        public ObserverScriptBundleModel GetActionScripts()
        {
            var model = new ObserverScriptBundleModel();

            if (Directory.Exists(TariscopeSettings.Paths.ObserverScripts))
            {
                foreach (var filename in Directory.GetFiles(TariscopeSettings.Paths.ObserverScripts))
                {
                    model.Root.Add(filename, Path.GetFileName(filename));
                }

                var dirs = Directory.GetDirectories(TariscopeSettings.Paths.ObserverScripts);
                foreach (var onedir in dirs)
                {
                    var foldername = Path.GetFileName(onedir);

                    model.Folders.Add(foldername, new Dictionary<string, string>());

                    foreach (var filename in Directory.GetFiles(onedir))
                    {
                        model.Folders[foldername].Add(filename, Path.GetFileName(filename));
                    }
                }
            }

            return model;
        }

        /// <summary>
        /// Writes the edit model back into config and returns the same instance. Each action key
        /// that the model holds replaces that action list with one unconditional script action; a
        /// null path becomes "". Keys that match no case are ignored, and action types missing from
        /// the model keep their existing lists.
        /// </summary>
        public ObserverConfiguration UpdateScriptsInObserverProfile(ObserverConfiguration config, ObserverScriptsEditModel model)
        {
            config.NextSubscribersAutoConnect = model.NextSubscribersAutoConnect;
            config.PeriodicActionInterval = model.PeriodicActionInterval;
            // The integer from the form is cast straight to AutoCreatePeriod, so any int is
            // accepted, even one with no named value.
            config.SubscribersAutoConnectPeriod = (AutoCreatePeriod)model.SubscribersAutoConnectPeriod;

            foreach (var oneaction in model.Actions)
            {
                switch (oneaction.Key)
                {
                    case (int)MediationActionType.ConnectDataSource:
                        #region Open_port
                        config.OpenPortAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                    case (int)MediationActionType.DisconnectDataSource:
                        #region Close_port
                        config.ClosePortAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                    case (int)MediationActionType.SubscriberCosChanged:
                        #region Set_subscriber_cos
                        config.SetSubscriberCosAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                    case (int)MediationActionType.DepartmentCosChanged:
                        #region Department_restriction_changed
                        config.DepartmentRestrictionChangedAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                    case (int)MediationActionType.PeriodicAction:
                        #region Periodic_action
                        config.PeriodicAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                    case (int)MediationActionType.NewCall:
                        #region New_call
                        config.NewCallAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                    case (int)MediationActionType.DatabaseUnavailable:
                        #region Database_unavailable
                        config.DatabaseUnavailableAction = new List<MediationAction>()
                        {
                            new MediationAction()
                            {
                                Conditions = new List<MediationActionCondition>(),
                                Type = "script",
                                ScriptPath = oneaction.Value ?? ""
                            }
                        };
                        #endregion
                        break;
                }
            }

            return config;
        }

        /// <summary>
        /// The reverse of UpdateScriptsInObserverProfile. For each available action type it shows
        /// the script path of the first configured action, or "" when there is none. Each type must
        /// appear once in AvailableActions, because Dictionary.Add throws on a repeated key.
        /// </summary>
        public ObserverScriptsEditModel GetScriptModelForEdit(ObserverConfiguration config)
        {
            var actions = new Dictionary<int, string>();

            foreach (var oneaction in MediationActionTypeClass.AvailableActions)
            {
                var list = oneaction.ActionFromConfiguration(config); 
                
                actions.Add((int)oneaction.type, list.Count > 0 ? list[0].ScriptPath ?? "" : "");
            }

            return new ObserverScriptsEditModel()
            {
                PeriodicActionInterval = config.PeriodicActionInterval,
                NextSubscribersAutoConnect = config.NextSubscribersAutoConnect,
                SubscribersAutoConnectPeriod = (int)config.SubscribersAutoConnectPeriod,
                Actions = actions
            };
        }
        #region IExport
        /// <summary>
        /// Chooses the export column width in GetColumnWidth: 250 for any format other than the
        /// default value, 55 for the default.
        /// </summary>
        public ExportTo Format { get; set; }
        /// <summary>
        /// Must match the 12 entries of ColumnNames and the cell indexes 0 to 11 in GetCellText.
        /// </summary>
        public int ColumnsCount => 12;
        /// <summary>
        /// Counts the cached table, so Update must have built AllObservers before an export.
        /// </summary>
        public int RowsCount => AllObservers.Count;
        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }
        /// <summary>
        /// Header texts by column index, in the same order as the GetCellText cases.
        /// </summary>
        public string?[] ColumnNames = new string?[] { "Name", "State", "Uptime", "Equipment", "Equipment type", "Last cdr date", "Last call date", "DB connected", "DS connected", "Real interval", "Predicted interval", "Remote" };
        public string GetColumnName(int column)
        {
            return ColumnNames[column]!;
        }
        public int GetColumnWidth(int column)
        {
            return Format != default(ExportTo) ? 250 : 55;
        }
        public int GetColumnHeadersHeight()
        {
            return 30;
        }
        public bool GetColumnVisible(int column)
        {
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
        /// <summary>
        /// Renders a row of the cached table by column index. Uptime is always "-", and an index
        /// outside 0 to 11 gives an empty string.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            return column switch
            {
                0 => AllObservers[row].ProfileName ?? "",
                1 => AllObservers[row].IsOnline.ToString(),
                2 => "-",
                3 => AllObservers[row].PbxName ?? "",
                4 => AllObservers[row].PbxType ?? "",
                5 => AllObservers[row].LastCDR.ToString(),
                6 => AllObservers[row].LastCall.ToString(),
                7 => AllObservers[row].IsDatabaseConnected.ToString(),
                8 => AllObservers[row].IsDatasourceConnected.ToString(),
                9 => AllObservers[row].RealCallsInterval.ToString(),
                10 => AllObservers[row].PredictedCallsInterval.ToString(),
                11 => AllObservers[row].IsRemote.ToString(),
                _ => string.Empty,
            };
        }

        /// <summary>
        /// Created on first use by GetTableStyle or GetCellStyle.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 stands for the header row and gets the head style; every other row gets the
        /// regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            return row != -1 ? Style.Value.GetRegularStyle() : Style.Value.GetHeadStyle();
        }
        #endregion


        /// <summary>
        /// Builds "&lt;name&gt;.json" under the observers folder. It returns false when the
        /// combined path's file name differs from that text, for example for "a/b", whose path ends
        /// in "b.json". This keeps new profiles directly in the folder.
        /// </summary>
        private static bool TryGetProfilePath(string profileName, out string path)
        {
            var fileName = $"{profileName}.json";
            path = Path.Combine(TariscopeSettings.Configurations.ObserversConfigPath, fileName);
            return Path.GetFileName(path) == fileName;
        }

        /// <summary>
        /// The throwing form of TryGetProfilePath, used by the create methods that return a name
        /// and have no false result to report.
        /// </summary>
        private static string GetProfilePath(string profileName)
        {
            if (!TryGetProfilePath(profileName, out var path))
            {
                throw new ArgumentException($"Invalid observer profile name: '{profileName}'.", nameof(profileName));
            }
            return path;
        }

        /// <summary>
        /// Appends 1, 2, 3 and so on to stub until the name is not in the cached table; it returns
        /// "stub1" even when "stub" itself is free. The check covers only cached names and does not
        /// look at files on disk.
        /// </summary>
        private string IndexedName(string stub)
        {
            var index = 0;
            string filename;

            do
            {
                index += 1;
                filename = $"{stub}{index}";

            } while (AllObservers.Any(x => x.ProfileName == filename));

            return filename;
        }

        /// <summary>
        /// Seconds since the last call, for example 90 when the last call was 90 seconds ago. It
        /// gives -1 when LastCall is not after the cutoff in the condition, which treats unset
        /// values as no call, and when the gap is over a day (86400 seconds), for example 25 hours,
        /// or 90000 seconds, gives -1.
        /// </summary>
        private int GetRealInterval(ObserverServerItem observer)
        {   
            try
            {
                if (observer.LastCall > new DateTime(2000, 1, 1))
                {
                    var interval = (int)(DateTime.Now - observer.LastCall).TotalSeconds;
                    if (interval > 24 * 60 * 60) return -1;
                    return interval;
                }
            }
            catch { }

            return -1;
        }

        /// <summary>
        /// Reads the most recent predicted silence value, in its stored integer unit, recorded at
        /// or before now for this equipment or for all equipment (a null PBXID). It returns -1 when
        /// no row is found or the query fails.
        /// </summary>
        private int GetPredictedInterval(ObserverServerItem observer)
        {
            try
            {
                using (var conn = TariscopeSettings.Connection.GetConnection())
                {
                    // The final argument, 30, is passed to MSSQL.NewQuery together with the
                    // connection and the query text.
                    using (var cmd = MSSQL.NewQuery(conn, "select top 1 Silence from PredictedSilenceToday where (PBXID = @pbxId or PBXID is null) and @now >= RecDate order by RecDate desc", 30))
                    {
                        cmd.Parameters.Add("@pbxId", SqlDbType.Int).Value = observer.EquipmentId;
                        cmd.Parameters.Add("@now", SqlDbType.DateTime).Value = DateTime.Now;

                        using (var reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows && reader.Read())
                            {
                                return reader.GetInt32(0);
                            }
                        }
                    }
                    return -1;
                }
            }
            catch { }

            return -1;
        }
    }
}
