/*
 * Drives the web side of directory import. Connect binds to an LDAP server and keeps the
 * credentials. GetChildren builds an in-memory tree of directory entries (Entries) that the user
 * browses and marks through SetSelect. ProcessModel and SaveProfile turn that selection and the
 * credentials into a synchronization profile saved to disk, and StartImport or StartImportFrom
 * hand a profile to SyncronizeEngine with the configured database connection. Root, Credentials
 * and Entries are state shared between calls, so Connect must succeed and GetChildren must run
 * before ProcessModel or SaveProfile. Helpers also read departments, rate plans and extra
 * directory attribute names from the database.
 */
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.IO;
using System.Linq;

using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.LDAP.Models;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.LDAP.Managers
{
    public class ADManager
    {
        /// <summary>
        /// Assigned by Connect; GetRoot hands it out and Reset clears it.
        /// </summary>
        private DirectoryEntry Root = null;
        /// <summary>
        /// Stored only after the bind in Connect got past its property read, so a non-null value
        /// means those credentials worked at that time.
        /// </summary>
        private LDAPLoginCredentialsModel Credentials = null;

        /// <summary>
        /// Profile picked for import; StartImportFrom reads its profile, so it must be set before
        /// that call.
        /// </summary>
        public LDAPModel ForImport = null;

        private SyncronizeEngine engine;

        public string Message { get; set; }

        /// <summary>
        /// Tree of browsed entries: GetChildren(DirectoryEntry, ...) replaces the top level, and
        /// GetChildren(string, ...) fills deeper levels on demand; null until the first call.
        /// </summary>
        public List<DirectoryEntryLowModel> Entries { get; private set; }
        public string Url { get; private set; }

        /// <summary>
        /// Loads the named profile and points both of its connection strings at the configured
        /// Tariscope database before synchronizing.
        /// </summary>
        public void StartImport(string Name)
        {
            var profile = SyncronizeConfiguration.GetProfile(Name);
            var cstr = TariscopeSettings.Connection.ConnectionString;
            profile.TariscopeConnectionString = cstr;
            profile.SQLConnectionString = cstr;
            engine = new SyncronizeEngine(cstr, profile);
            engine.SyncronizeRootEntries();
        }

        /// <summary>
        /// Same as StartImport but takes the profile already held in ForImport instead of loading
        /// one by name.
        /// </summary>
        public void StartImportFrom()
        {
            var profile = ForImport.profile;
            var cstr = TariscopeSettings.Connection.ConnectionString;
            profile.TariscopeConnectionString = cstr;
            profile.SQLConnectionString = cstr;
            engine = new SyncronizeEngine(cstr, profile);
            engine.SyncronizeRootEntries();
        }

        /// <summary>
        /// Creates the configuration folder first so listing profiles works on a fresh install; the
        /// filter is a case-insensitive substring match, and a blank filter returns every profile.
        /// </summary>
        public List<string> GetProfiles(string s)
        {
            if (!Directory.Exists(SyncronizeConfiguration.ConfigurationFolder))
                Directory.CreateDirectory(SyncronizeConfiguration.ConfigurationFolder);
            var list = SyncronizeConfiguration.GetProfiles();
            if (string.IsNullOrWhiteSpace(s))
                return list;
            else
                return list.Where(item => item.ToLower().Contains(s.ToLower())).ToList();
        }

        /// <summary>
        /// Reconnects with the stored credentials to check they still bind; on failure Message
        /// holds the error and nothing is written.
        /// </summary>
        public bool SaveProfile(LDAPModel model)
        {
            model = ProcessModel(model);
            if (!Connect(Credentials))
                return false;
            model.profile.ADAuthType = Credentials.AuthType;
            model.profile.SaveProfile(model.ProfileName);
            return true;
        }

        /// <summary>
        /// Needs a prior successful Connect (Credentials) and a loaded tree (Entries); either being
        /// null throws here.
        /// </summary>
        public LDAPModel ProcessModel(LDAPModel model)
        {
            var profile = model.profile;
            model.LoginCredentials = Credentials;
            profile.LDAPServerName = model.LoginCredentials.ServerName;
            profile.LDAPLogin = model.LoginCredentials.Login;
            profile.LDAPPassword = model.LoginCredentials.Password;
            profile.LDAPRootDC = model.LoginCredentials.RootDC ?? "";
            profile.RootEntries = new List<string>();
            // Only the top level of Entries is scanned, so only top-level selections become root
            // entries.
            foreach (var item in Entries)
            {
                if (item.Selected)
                    profile.RootEntries.Add(item.Path);
            }
            foreach (var item in profile.Mapping)
            {
                // Blank mappings are normalized to an empty string so whitespace never reaches the
                // saved profile.
                if (string.IsNullOrWhiteSpace(item.DirectoryField))
                {
                    item.DirectoryField = string.Empty;
                }
            }
            var cstr = TariscopeSettings.Connection.ConnectionString;
            // Unlike StartImport, this profile keeps the full string in SQLConnectionString and
            // gets a copy with no initial catalog and MARS off in TariscopeConnectionString.
            var builder = new SqlConnectionStringBuilder(cstr)
            {
                InitialCatalog = "",
                MultipleActiveResultSets = false,
            };
            profile.SQLConnectionString = cstr;
            profile.TariscopeConnectionString = builder.ToString();
            return model;
        }

        /// <summary>
        /// Returns false when no profile file exists for the name.
        /// </summary>
        public bool DeleteProfile(string Name)
        {
            var path = SyncronizeConfiguration.GetProfilePath(Name);
            if (System.IO.File.Exists(path))
            {
                System.IO.File.Delete(path);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Entries, Url and Message are left as they were.
        /// </summary>
        public void Reset()
        {
            this.Root = null;
            this.Credentials = null;
            this.ForImport = null;
        }

        public bool Connect(LDAPLoginCredentialsModel cred)
        {
            var rootDC = string.IsNullOrWhiteSpace(cred.RootDC) ? "" : "/" + cred.RootDC;
            Url = "LDAP://" + cred.ServerName + rootDC;
            try
            {
                // The stored int is cast straight to AuthenticationTypes; the model's default of 1
                // is Secure.
                this.Root = new DirectoryEntry(Url, cred.Login, cred.Password, (AuthenticationTypes)cred.AuthType);
                // The DirectoryEntry constructor does not contact the server; reading Properties
                // forces the bind, so a bad server or password fails inside this try.
                var countProperties = this.Root.Properties.Count; // это заглушка для того чтобы исключения обрабатывались в блоке try/catch
                this.Credentials = cred;
                return true;
            }
            catch (Exception ex)
            {
                // Callers read Message to show why the bind failed.
                this.Message = ex.Message;
                return false;
            }
        }

        public DirectoryEntry GetRoot()
        {
            return this.Root;
        }

        public LDAPLoginCredentialsModel GetCredentials()
        {
            return this.Credentials;
        }

        /// <summary>
        /// Rebuilds Entries from the direct children of element, discarding any previously loaded
        /// tree.
        /// </summary>
        public List<DirectoryEntryLowModel> GetChildren(DirectoryEntry element, LDAPModel pmodel)
        {
            
            Entries = new List<DirectoryEntryLowModel>();
            List<string> RootEntries = new List<string>();
            if (pmodel != null)
                RootEntries = GetRootEntries(pmodel);
            
            foreach (DirectoryEntry item in element.Children)
            {
                // When a profile is given, a child is pre-selected if its Name (e.g. "OU=Sales")
                // equals one of the profile's root entries.
                if (RootEntries.Count > 0)
                {
                    bool selected = false;
                    foreach(string str in RootEntries)
                        if (str == item.Name.ToString())
                        {
                            selected = true;
                            break;
                        }
                    Entries.Add(new DirectoryEntryLowModel() { Name = item.Name, GUID = item.Guid.ToString(), Path = item.Path, Selected = selected });
                } else
                {
                    Entries.Add(new DirectoryEntryLowModel() { Name = item.Name, GUID = item.Guid.ToString(), Path = item.Path });
                }
            }
            return Entries;
        }

        /// <summary>
        /// Loads children for one node on first request and returns the whole tree, not just the
        /// new children.
        /// </summary>
        public List<DirectoryEntryLowModel> GetChildren(string GUID, LDAPModel pmodel)
        {
            DirectoryEntryLowModel elmodel = GetEntryByGUID(Entries, GUID);
            List<string> RootEntries = new List<string>();
            if (pmodel != null)
                RootEntries = GetRootEntries(pmodel);

            // Children is assigned before the try, so a node is queried at most once; if loading
            // throws, it keeps an empty list.
            if (elmodel != null && elmodel.Children == null)
            {
                elmodel.Children = new List<DirectoryEntryLowModel>();
                try
                {
                    var e = GetElementByGUID(this.Credentials, GUID);
                    foreach (DirectoryEntry item in e.Children)
                    {
                        // With root entries present, a child is pre-selected when its Name matches
                        // one of them.
                        if (RootEntries.Count > 0)
                        {
                            bool selected = false;
                            foreach (string str in RootEntries)
                                if (str == item.Name.ToString())
                                {
                                    selected = true;
                                    break;
                                }
                            elmodel.Children.Add(new DirectoryEntryLowModel() { Name = item.Name, GUID = item.Guid.ToString(), Path = elmodel.Path, Selected = selected });
                        }
                        else
                        {
                            elmodel.Children.Add(new DirectoryEntryLowModel() { Name = item.Name, GUID = item.Guid.ToString(), Path = elmodel.Path });
                        }
                    }
                }
                catch
                { }
            }
            return Entries;
        }

        public List<string> GetRootEntries(LDAPModel model)
        {
            List<string> RootEntries = new List<string>();
            string str = "";
            string s = model.profile.LDAPServerName;
            int cnt = model.profile.RootEntries.Count;
            foreach (string item in model.profile.RootEntries)
            {
                str = item.Substring(8 + s.Length, item.IndexOf(",") - 8 - s.Length);
                RootEntries.Add(str);
            }
            return RootEntries;
        }

        /// <summary>
        /// Maps each property name to the string of its Value; any exception ends the loop and
        /// returns what was gathered so far.
        /// </summary>
        public Dictionary<string, string> GetAttributes(DirectoryEntry element)
        {
            var result = new Dictionary<string, string>();
            try
            {                
                foreach (PropertyValueCollection e in element.Properties.Values)
                {
                    result.Add(e.PropertyName, e.Value.ToString());
                }
            }
            catch
            {
            }
            return result;
        }

        public DirectoryEntry GetElementByGUID(LDAPLoginCredentialsModel cred, string GUID)
        {
            var rootDC = string.IsNullOrWhiteSpace(cred.RootDC) ? "" : "/" + cred.RootDC;
            // Binds by GUID using the "<GUID=...>" form; a blank GUID or the string "undefined"
            // yields the root URL instead.
            var result = new DirectoryEntry("LDAP://" + cred.ServerName + rootDC + (string.IsNullOrWhiteSpace(GUID) || GUID == "undefined" ? "" : "/<GUID=" + GUID + ">"), cred.Login, cred.Password, (AuthenticationTypes)cred.AuthType);
            try
            {
                var countProperties = Root.Properties.Count; // это заглушка для того чтобы исключения обрабатывались в блоке try/catch
                return result;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Searches the whole loaded tree; an unknown GUID is ignored.
        /// </summary>
        public void SetSelect(string GUID, bool Select)
        {
            DirectoryEntryLowModel elmodel = GetEntryByGUID(Entries, GUID);
            if (elmodel != null)
            {
                elmodel.Selected = Select;
            }
        }

        /// <summary>
        /// Builds node → department → sub-department trees over one connection shared by every
        /// level.
        /// </summary>
        public List<NodeLowModel> GetDepartments()
        {
            var list = new List<NodeLowModel>();
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var node in Nodes.Instance(cn).Load())
                {
                    var item = new NodeLowModel()
                    {
                        Name = node.Name,
                        Children = new List<DepartmentLowModel>(),
                    };
                    // The true argument selects the top-level departments of the node;
                    // GetChildrenOfDepartment then descends from each.
                    foreach (var department in Departments.Instance(cn).Load(node.ID, true))
                    {
                        var children = new DepartmentLowModel()
                        {
                            ID = department.ID,
                            Name = department.Name,
                            Children = new List<DepartmentLowModel>(),
                        };
                        children.Children.AddRange(GetChildrenOfDepartment(cn, department, node.ID));
                        item.Children.Add(children);
                    }
                    list.Add(item);
                }
            }
            return list;
        }

        /// <summary>
        /// Rate plan ID to name; ToDictionary throws on a duplicate ID.
        /// </summary>
        public Dictionary<int, string> GetRatePlanes()
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                return Planes.Instance(cn).LoadDetails().ToDictionary(x => x.ID, y => y.Name);
            }
        }

        /// <summary>
        /// Newline-separated paths of selected top-level entries; empty when no tree has been
        /// loaded.
        /// </summary>
        public string GetPathes()
        {
            if (Entries == null)
                return string.Empty;
            return string.Join("\n", Entries.Where(item => item.Selected).Select(item => item.Path));
        }

        /// <summary>
        /// Depth-first recursion; stops where Load returns no children.
        /// </summary>
        List<DepartmentLowModel> GetChildrenOfDepartment(SqlConnection cn, Department parent, int NodeID)
        {
            var list = new List<DepartmentLowModel>();
            foreach (var item in Departments.Instance(cn).Load(parent))
            {
                var children = new DepartmentLowModel()
                {
                    ID = item.ID,
                    Name = item.Name,
                    Children = new List<DepartmentLowModel>(),
                };
                children.Children.AddRange(GetChildrenOfDepartment(cn, item, NodeID));
                list.Add(children);
            }
            return list;
        }

        /// <summary>
        /// Checks the current level first, then recurses into children that have been loaded;
        /// returns null when nothing matches.
        /// </summary>
        private DirectoryEntryLowModel GetEntryByGUID(List<DirectoryEntryLowModel> list, string GUID)
        {
            var result = list.FirstOrDefault(x => x.GUID == GUID);
            if (result != null)
                return result;
            foreach (var item in list)
            {
                if (item.Children != null)
                {
                    result = GetEntryByGUID(item.Children, GUID);
                    if (result != null)
                        return result;
                }
            }
            return result;
        }

        /// <summary>
        /// Reads the comma-separated AdditionalADAttributes setting; a failed query leaves the
        /// value empty and the result empty.
        /// </summary>
        public List<string> GetAdditionalAttributes()
        {
            var result = new List<string>();
            var AdditionalAttributes = "";
            var sqlStr = "SELECT ISNULL([Value],'') AS ValueList FROM Settings WHERE [Key] ='AdditionalADAttributes'";
            try
            {
                using (var connection = new SqlConnection(TariscopeSettings.Connection.ConnectionString))
                {
                    connection.Open();
                    var dr = new SqlCommand(sqlStr, connection).ExecuteReader();
                    if (dr.HasRows)
                    {
                        // If several rows match, the last one read wins.
                        while (dr.Read())
                            AdditionalAttributes = (string)dr["ValueList"];
                        dr.Close();
                    }
                }
            }
            catch
            {

            }
            // Splits on commas and trims, e.g. "title, company" gives "title" then "company";
            // values one character long or shorter are ignored.
            if (AdditionalAttributes.Length > 1)
            {
                int p = 0;
                do
                {
                    p = AdditionalAttributes.IndexOf(",");
                    if (p > 0)
                    {
                        string s = AdditionalAttributes.Substring(0, p).Trim();
                        result.Add(s);
                        AdditionalAttributes = AdditionalAttributes.Substring(p + 1);
                    }
                    else
                    {
                        result.Add(AdditionalAttributes.Trim());
                    }
                } while (p > 0);
            }
            return result;
        }

    }
}
