/*
 * Manages stored scheduled jobs for a web administration page through the Jobs data layer: it
 * loads jobs into TariscopeTaskModel rows, searches and sorts them, toggles, queues, stops and
 * deletes them, and saves each job kind. Every save opens a connection, loads or creates the job
 * record, copies model fields onto it and calls Save. Filter names are translated between the
 * stored markers "<No filter>"/"<Custom filter>" and the labels ColumnHeaders[15] and [16].
 * Filters must be filled by LoadFilters before a call-archive task is saved or a filter's SQL is
 * read. Currency methods edit SelectedCurrencyProfile in memory, and only SaveSelectedProfile
 * writes it out.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public partial class TariscopeTasksManager : CookieBase<TariscopeTaskModel>
    {
        /// <summary>
        /// Abonent-list query used whenever a task's SQLList is null, empty or whitespace: it
        /// returns ID and EMail of abonents whose ConnectDate–DisconnectDate window contains the
        /// database server's current time.
        /// </summary>
        public const string DefaultSQL = "SELECT ID, EMail FROM dbo.ab_mc_abonents WHERE GETDATE() BETWEEN ConnectDate AND DisconnectDate";
        /// <summary>
        /// Filter choices: two pseudo-entries for no filter and custom filter, followed by what
        /// TariscopeFilterManager enumerates. Filled by LoadFilters and searched by name in
        /// SaveCallArchiveTask and LoadSQLFilter.
        /// </summary>
        public List<FileInfoBase> Filters { get; set; }
        /// <summary>
        /// The profile edited by the currency methods; it stays null until LoadCurrencyProfile
        /// assigns it, so those methods need that call first.
        /// </summary>
        public CurrencyConfiguration SelectedCurrencyProfile { get; set; }
        public List<String> CurrencyProfiles { get; set; }
        public int IDForEdit { get; set; }
        /// <summary>
        /// Text written as LastResult by RunTask.
        /// </summary>
        public string ServiceLastResultQ { get; set; } = "Manualy queued";
        /// <summary>
        /// Text written as LastResult by StopTask.
        /// </summary>
        public string ServiceLastResultS { get; set; } = "Manualy stopped";

        /// <summary>
        /// SQL text of the custom filter: LoadSQLFilter returns it for the custom entry, and
        /// SaveCallArchiveTask stores it as FilterText.
        /// </summary>
        public string CustomFilter { get; set; } = "";
        /// <summary>
        /// Indices 0–14 are export column titles in the same order as GetCellText and the Columns
        /// keys; 15 and 16 are display labels for the two pseudo-filters, which differ in letter
        /// case from the stored markers "&lt;No filter&gt;" and "&lt;Custom filter&gt;".
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Name", "Next date", "Description", "Period", "Action type", "Filter name", "Report name", "Last date", "Last result", "Status", "File path", "File mask", "Send mail", "Email", "ID", "<No Filter>", "<Custom Filter>" };

        public TariscopeTasksManager() : base("TariscopeTasks")
        {
        }

        /// <summary>
        /// Default column visibility, keyed in the same order as the export columns 0–14; seven of
        /// the fifteen columns start visible.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>() {
                { "name", true },
                { "nextd", true },
                { "desc", false },
                { "period", true },
                { "action", true },
                { "filter", false },
                { "report", false },
                { "lastd", true },
                { "lastr", true },
                { "status", true },
                { "file", false },
                { "mask", false },
                { "send", false },
                { "email", false },
                { "id", false }
            };
        }

        /// <summary>
        /// Reads every job through Jobs.Details() on one connection and converts each one. The
        /// stored pseudo-filter markers are replaced with the ColumnHeaders labels so that the UI
        /// and Filters use one spelling. For example, a stored "&lt;No filter&gt;" becomes "&lt;No
        /// Filter&gt;".
        /// </summary>
        public List<TariscopeTaskModel> LoadTasks()
        {
            var model = new List<TariscopeTaskModel>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var list = Jobs.Instance(connection).Details();
                foreach (var item in list)
                {
                    var tm = item.ToTariscopeTaskModel();
                    if (tm.FilterName == "<No filter>")
                    {
                        tm.FilterName = ColumnHeaders[15];
                    }
                    else if (tm.FilterName == "<Custom filter>")
                    {
                        tm.FilterName = ColumnHeaders[16];
                    }

                    model.Add(tm);
                }
            }
            return model;
        }

        public List<TariscopeTaskModel> Search(List<TariscopeTaskModel> list, string SearchParam)
        {
            // A null, empty or whitespace search term returns the input list itself rather than a
            // copy.
            if (string.IsNullOrWhiteSpace(SearchParam))
                return list;

            SearchParam = SearchParam.ToLower();
            // The lowercased fields are matched against the lowercased SearchParam. Name,
            // Description and ReportName must be non-null, or this throws.
            return list.Where(x => x.Name.ToLower().Contains(SearchParam) ||
            x.Description.ToLower().Contains(SearchParam) || x.ReportName.ToLower().Contains(SearchParam)).ToList();
        }

        public override List<TariscopeTaskModel> Sort(List<TariscopeTaskModel> list)
        {
            // SortColumnName picks the key. Any IsAsc value other than false sorts ascending, and
            // an unknown or null column name returns the list unchanged in its original order.
            switch (SortColumnName)
            {
                case nameof(TariscopeTaskModel.Name):
                    return IsAsc == false ? list.OrderByDescending(item => item.Name).ToList() : list.OrderBy(item => item.Name).ToList();

                case nameof(TariscopeTaskModel.NextDate):
                    return IsAsc == false ? list.OrderByDescending(item => item.NextDate).ToList() : list.OrderBy(item => item.NextDate).ToList();

                case nameof(TariscopeTaskModel.Description):
                    return IsAsc == false ? list.OrderByDescending(item => item.Description).ToList() : list.OrderBy(item => item.Description).ToList();

                case nameof(TariscopeTaskModel.Period):
                    return IsAsc == false ? list.OrderByDescending(item => item.Period).ToList() : list.OrderBy(item => item.Period).ToList();

                case nameof(TariscopeTaskModel.ActionType):
                    return IsAsc == false ? list.OrderByDescending(item => item.ActionType).ToList() : list.OrderBy(item => item.ActionType).ToList();

                case nameof(TariscopeTaskModel.FilterName):
                    return IsAsc == false ? list.OrderByDescending(item => item.FilterName).ToList() : list.OrderBy(item => item.FilterName).ToList();

                case nameof(TariscopeTaskModel.ReportName):
                    return IsAsc == false ? list.OrderByDescending(item => item.ReportName).ToList() : list.OrderBy(item => item.ReportName).ToList();

                case nameof(TariscopeTaskModel.LastDate):
                    return IsAsc == false ? list.OrderByDescending(item => item.LastDate).ToList() : list.OrderBy(item => item.LastDate).ToList();

                case nameof(TariscopeTaskModel.LastResult):
                    return IsAsc == false ? list.OrderByDescending(item => item.LastResult).ToList() : list.OrderBy(item => item.LastResult).ToList();

                case nameof(TariscopeTaskModel.Status):
                    return IsAsc == false ? list.OrderByDescending(item => item.Status).ToList() : list.OrderBy(item => item.Status).ToList();

                case nameof(TariscopeTaskModel.FilePath):
                    return IsAsc == false ? list.OrderByDescending(item => item.FilePath).ToList() : list.OrderBy(item => item.FilePath).ToList();

                case nameof(TariscopeTaskModel.FileMask):
                    return IsAsc == false ? list.OrderByDescending(item => item.FileMask).ToList() : list.OrderBy(item => item.FileMask).ToList();

                case nameof(TariscopeTaskModel.SendMail):
                    return IsAsc == false ? list.OrderByDescending(item => item.SendMail).ToList() : list.OrderBy(item => item.SendMail).ToList();

                case nameof(TariscopeTaskModel.Email):
                    return IsAsc == false ? list.OrderByDescending(item => item.Email).ToList() : list.OrderBy(item => item.Email).ToList();

                // A literal string here, while the other cases use nameof; the incoming column
                // name must be exactly "ID".
                case "ID":
                    return IsAsc == false ? list.OrderByDescending(item => item.ID).ToList() : list.OrderBy(item => item.ID).ToList();

                default:
                    return list;
            }
        }

        /// <summary>
        /// Loads one job by id and applies the same pseudo-filter label mapping as LoadTasks. When
        /// no job exists, it returns a fresh empty model instead of null, so callers always get an
        /// object.
        /// </summary>
        public TariscopeTaskModel GetTask(int id)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var item = Jobs.Instance(connection).Details(id);
                if (item != null)
                {
                    var tm = item.ToTariscopeTaskModel();
                    if (tm.FilterName == "<No filter>")
                    {
                        tm.FilterName = ColumnHeaders[15];
                    }
                    else if (tm.FilterName == "<Custom filter>")
                    {
                        tm.FilterName = ColumnHeaders[16];
                    }

                    return tm;
                }
            }
            return new TariscopeTaskModel();
        }

        /// <summary>
        /// An unknown id yields the Name of an empty model rather than an exception.
        /// </summary>
        public string GetTaskName(int id)
        {
            return GetTask(id).Name;
        }

        /// <summary>
        /// Reads the current active flag through GetTask, then writes its inverse with SetActive on
        /// a second connection. The result is SetActive's return value; any exception, including a
        /// connection failure, is swallowed and reported as false.
        /// </summary>
        public bool ActiveTask(int id)
        {
            try
            {
                var model = GetTask(id);
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    // The flipped value is kept on the model only so it can be passed to
                    // SetActive; nothing else reads it.
                    model.IsActive = !model.IsActive;
                    return Jobs.Instance(cn: connection).SetActive(id: model.ID, IsActive: model.IsActive);
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// Only writes the job's status as Queued, with the current local time as LastDate and
        /// ServiceLastResultQ as LastResult; nothing is executed in this method. Exceptions become
        /// false.
        /// </summary>
        public bool RunTask(int id)
        {
            try
            {
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    return Jobs.Instance(cn: connection).SetStatus(id: id, Status: JobStatusEnum.Queued, LastDate: DateTime.Now, LastResult: ServiceLastResultQ);
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// Writes status NotRunning with the current local time and ServiceLastResultS; as in
        /// RunTask, any exception is turned into false.
        /// </summary>
        public bool StopTask(int id)
        {
            try
            {
                using (var connection = TariscopeSettings.Connection.GetConnection())
                {
                    return Jobs.Instance(cn: connection).SetStatus(id: id, Status: JobStatusEnum.NotRunning, LastDate: DateTime.Now, LastResult: ServiceLastResultS);
                }
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// Maps abonent ID to AbonentName for the abonents that SearchAbonent returns. A null
        /// search term is passed as "". Dictionary.Add throws if the search returns the same ID
        /// twice.
        /// </summary>
        public Dictionary<int, String> GetAbonents(string s)
        {
            var ret = new Dictionary<int, string>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var abonents = Abonents.Instance(connection).SearchAbonent(s == null ? "" : s);
                foreach (var abonent in abonents)
                {
                    ret.Add(key: abonent.ID, value: abonent.AbonentName);
                }
            }
            return ret;
        }

        /// <summary>
        /// Both values are written as named properties in the database, with a description string,
        /// on one connection.
        /// </summary>
        public void SavePrinterSettings(string PathToAdobe, string PrinterName)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                // The "ACRORD32" key is also read back by GetPrinterAcroRd32, so the two names
                // must match.
                Properties.SetProperty(connection, "ACRORD32", PathToAdobe, "Path to Adobe Reader");
                // The "PRINTERNAME" key is also read back by GetSelectedPrinterName.
                Properties.SetProperty(connection, "PRINTERNAME", PrinterName, "Name of selected printer");
            }
        }

        public string GetPrinterAcroRd32()
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                return Properties.GetProperty(connection, "ACRORD32");
            }
        }

        public string GetSelectedPrinterName()
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                return Properties.GetProperty(connection, "PRINTERNAME");
            }
        }

        /// <summary>
        /// Lists the printers installed on the machine running this code, as reported by
        /// System.Drawing.Printing; the list holds each name's string form.
        /// </summary>
        public List<string> GetPrinterList()
        {
            var list = new List<string>();
            foreach (var name in PrinterSettings.InstalledPrinters)
            {
                list.Add(name.ToString());
            }
            return list;
        }

        /// <summary>
        /// Copies the proxy settings onto SelectedCurrencyProfile and then persists the whole
        /// profile, including earlier item edits, under the given name. This is the only method
        /// here that writes a profile.
        /// </summary>
        public void SaveSelectedProfile(string name, bool proxy, string server, string login, string pass)
        {
            SelectedCurrencyProfile.UseProxy = proxy;
            SelectedCurrencyProfile.ProxyURL = server;
            SelectedCurrencyProfile.ProxyUser = login;
            SelectedCurrencyProfile.ProxyPassword = pass;

            SelectedCurrencyProfile.SaveProfile(name);
        }

        /// <summary>
        /// Returns false when no profile file exists at the path CurrencyConfiguration resolves for
        /// the name; otherwise it deletes the file and returns true.
        /// </summary>
        public bool DeleteCurrencyProfile(string name)
        {
            var path = CurrencyConfiguration.GetProfilePath(name);
            if (File.Exists(path))
            {
                File.Delete(path);
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Removes the first element whose CurrencyCode equals code, by ordinal string equality.
        /// The change is made in memory only and needs SaveSelectedProfile to persist.
        /// </summary>
        public bool DeleteCurrencyItem(String code)
        {
            var item = SelectedCurrencyProfile.Elements.FirstOrDefault(x => x.CurrencyCode == code);
            if (item == null)
            {
                return false;
            }
            else
            {
                SelectedCurrencyProfile.Elements.Remove(item);
            }
            return true;
        }

        /// <summary>
        /// Adds a new currency item, or replaces the one found by oldCode when IsEdit is true. An
        /// edited item is removed and re-added, so it moves to the end of Elements. Codes are not
        /// checked for uniqueness; lookups by code take the first match. Returns false only when an
        /// edit finds no item with oldCode.
        /// </summary>
        public bool EditCurrencyItem(bool IsEdit, string oldCode, string newCode, string splitter, double factor, string url, string sk1, string sk2, string reg, string ek)
        {
            CurrencyItem item;
            if (IsEdit)
            {
                item = SelectedCurrencyProfile.Elements.FirstOrDefault(x => x.CurrencyCode == oldCode);
                if (item == null)
                {
                    return false;
                }
                SelectedCurrencyProfile.Elements.Remove(item);
            }
            else
            {
                item = new CurrencyItem();
            }

            item.CurrencyCode = newCode;
            item.FloatingPointChar = splitter;
            item.Factor = factor;
            item.Url = url;
            item.Startkey1 = sk1;
            item.Startkey2 = sk2;
            item.RegExMatch = reg;
            item.EndKey = ek;

            SelectedCurrencyProfile.Elements.Add(item);
            return true;
        }

        /// <summary>
        /// Returns null when no element has the code.
        /// </summary>
        public CurrencyItem LoadCurrencyItem(string code)
        {
            return SelectedCurrencyProfile.Elements.FirstOrDefault(x => x.CurrencyCode == code);
        }

        /// <summary>
        /// Replaces the in-memory profile, discarding unsaved edits to the previous one.
        /// </summary>
        public void LoadCurrencyProfile(string name)
        {
            SelectedCurrencyProfile = CurrencyConfiguration.GetProfile(name);
        }

        /// <summary>
        /// The configuration folder must be set before it is read. It is created if missing so that
        /// GetProfiles works on a first run. The resulting names fill CurrencyProfiles.
        /// </summary>
        public void LoadCurrencyProfiles()
        {
            CurrencyConfiguration.SetConfigurationFolder(TariscopeCommonPath.GetTariscopeCommonFolder());
            if (!Directory.Exists(CurrencyConfiguration.ConfigurationFolder))
            {
                Directory.CreateDirectory(CurrencyConfiguration.ConfigurationFolder);
            }
            CurrencyProfiles = CurrencyConfiguration.GetProfiles();
        }

        /// <summary>
        /// Ensures the folder exists under the common application data folder; on Windows this is
        /// typically ProgramData\Tariscope\AdSync.
        /// </summary>
        public void CreateADSyncFolder()
        {
            var folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Tariscope", "AdSync");
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }
        }

        /// <summary>
        /// Shared save pattern: ID 0 means a new job. Add creates a row named after the model, and
        /// Details reloads it by the returned id; any other ID loads the existing row. Success is
        /// judged by Save returning a positive id.
        /// </summary>
        public bool SaveUpdCurrencyTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                // NextDate is only overwritten for active tasks, so deactivating a task keeps its
                // stored next date.
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                // A fixed filter value in the "IsStandard:Calls:Name" format with an empty name;
                // SaveCallArchiveTask builds real values in the same format.
                job.FilterName = "False:Calls:";
                job.ProfileName = model.ProfileName;
                job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;

                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves an executer job. EXEPath is split so that FilePath holds its directory and
        /// Filename holds its file name. For example, "C:\Tools\run.exe" becomes "C:\Tools" and
        /// "run.exe".
        /// </summary>
        public bool SaveExecuterTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.FilterName = "False:Calls:";
                job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                job.FilePath = Path.GetDirectoryName(model.EXEPath);
                job.Filename = Path.GetFileName(model.EXEPath);
                job.FilterText = model.FilterText;
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves a group job: the chain type, Tasks and RerunAttempt are copied from the model. No
        /// abonent SQL is set here, so an existing job keeps its stored value.
        /// </summary>
        public bool SaveGroupTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.FilterName = "False:Calls:";
                job.ChainType = model.ChainType.ToJobChainTypeEnum();
                job.Tasks = model.Tasks;
                job.RerunAttempt = model.RerunAttempt;
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves a newsletter job. The abonent SQL is built with IncludeAll true, so it selects
        /// every column (SELECT *) rather than only ID. The newsletter subject is stored in the
        /// job's Tasks field, while Subject holds the mail subject.
        /// </summary>
        public bool SaveNewsletterTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.FilterName = "False:Calls:";
                // The model's integer is cast directly to the enum. A value that matches none of
                // the three cases leaves AbonentsListSQL as already stored, or as the freshly
                // added job's default.
                job.AbonentListType = (AbonentListEnum)model.AbonentListType;
                job.AbonentsListAlternative = model.AbonentsListAlternative ?? "";
                switch (job.AbonentListType)
                {
                    case AbonentListEnum.SQL:
                        job.AbonentsListSQL = String.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                        break;

                    case AbonentListEnum.Abonents:
                        job.AbonentsListSQL = this.GetSQLForAbonents(Ids: model.AbonentsListAlternative, true);
                        break;

                    case AbonentListEnum.Groups:
                        job.AbonentsListSQL = this.GetSQLForDepartments(Ids: model.AbonentsListAlternative, true);
                        break;
                }

                job.NewsletterText = model.NewsletterText;
                job.Tasks = model.NewsletterSubject;
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Same abonent-list handling as SaveNewsletterTask, but with IncludeAll false, so Abonents
        /// and Groups queries return only the ID column.
        /// </summary>
        public bool SaveChargerTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.FilterName = "False:Calls:";
                job.AbonentListType = (AbonentListEnum)model.AbonentListType;
                job.AbonentsListAlternative = model.AbonentsListAlternative ?? "";
                switch (job.AbonentListType)
                {
                    case AbonentListEnum.SQL:
                        job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                        break;

                    case AbonentListEnum.Abonents:
                        job.AbonentsListSQL = this.GetSQLForAbonents(Ids: model.AbonentsListAlternative, false);
                        break;

                    case AbonentListEnum.Groups:
                        job.AbonentsListSQL = this.GetSQLForDepartments(Ids: model.AbonentsListAlternative, false);
                        break;
                }
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves a call-archive job. The filter label chosen in the UI is mapped back to the stored
        /// form, and the archive file name is FileMask plus ".tsax". For example, "calls-%m"
        /// becomes "calls-%m.tsax".
        /// </summary>
        public bool SaveCallArchiveTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                // The labels at ColumnHeaders[15] and [16] map back to the stored markers. Only
                // the custom filter also stores CustomFilter as FilterText.
                if (model.FilterName == ColumnHeaders[15])
                {
                    job.FilterName = "<No filter>";
                }
                else if (model.FilterName == ColumnHeaders[16])
                {
                    job.FilterName = "<Custom filter>";
                    job.FilterText = CustomFilter;
                }
                else
                {
                    // Filters must already be loaded; a null list makes FirstOrDefault throw. A
                    // name not found in Filters is stored as no filter.
                    var filename = Filters.FirstOrDefault(x => x.Name == model.FilterName);
                    if (filename != null)
                    {
                        // The prefix records the filter's kind. For example, a standard filter
                        // "Outgoing" is stored as "True:Calls:Outgoing", and a user filter with
                        // that name as "False:Calls:Outgoing".
                        job.FilterName = (filename is StandardFilterInfo ? "True" : "False") + ":Calls:" + model.FilterName;
                    }
                    else
                    {
                        job.FilterName = "<No filter>";
                    }
                }
                job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                job.FilePath = model.FilePath;
                job.Filename = model.FileMask + ".tsax";
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves an AD sync job; ADProfileName is stored as ProfileName. Null path, mask and type
        /// fall back to the defaults below, which keep their placeholder tokens as literal text.
        /// </summary>
        public bool SaveADSyncTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.FilterName = "False:Calls:";
                job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                job.ProfileName = model.ADProfileName;
                job.FilePath = model.FilePath ?? "%MyDocuments%\\Tariscope\\";
                // Mask and extension are joined directly, so FileType must include its dot. Both
                // null gives "report-%y-%m.html".
                job.Filename = (model.FileMask ?? "report-%y-%m") + (model.FileType ?? ".html");
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves a backup job; the file name is FileMask plus ".bak", and FilePath is copied as
        /// given.
        /// </summary>
        public bool SaveBackupTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.FilterName = "False:Calls:";
                job.FilePath = model.FilePath;
                job.Filename = model.FileMask + ".bak";
                job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                job.SendMail = model.SendMail;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Saves a report job: the abonent list is handled as in SaveChargerTask, and the report
        /// name, variables and upload settings are copied from the model.
        /// </summary>
        public bool SaveReportTask(TariscopeTaskModel model)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var listClass = Jobs.Instance(connection);
                var job = model.ID == 0 ? listClass.Details(id: listClass.Add(Name: model.Name)) : listClass.Details(id: model.ID);

                job.Name = model.Name;
                job.Description = model.Description ?? "";
                job.IsActive = model.IsActive;
                if (model.IsActive)
                {
                    job.NextDate = model.NextDate;
                }
                job.Period = model.Period.ToJobPeriodEnum();
                job.PeriodEvery = model.Every;
                job.Action = model.ActionType.ToActionTypeEnum();
                job.AbonentListType = (AbonentListEnum)model.AbonentListType;
                job.AbonentsListAlternative = model.AbonentsListAlternative ?? "";
                switch (job.AbonentListType)
                {
                    case AbonentListEnum.SQL:
                        job.AbonentsListSQL = string.IsNullOrWhiteSpace(model.SQLList) ? DefaultSQL : model.SQLList;
                        break;

                    case AbonentListEnum.Abonents:
                        job.AbonentsListSQL = this.GetSQLForAbonents(Ids: model.AbonentsListAlternative, false);
                        break;

                    case AbonentListEnum.Groups:
                        job.AbonentsListSQL = this.GetSQLForDepartments(Ids: model.AbonentsListAlternative, false);
                        break;
                }
                job.ReportName = model.ReportName;
                // Variables default to an empty JSON object when the model has none.
                job.Variables = model.Vars ?? "{}";
                job.Tasks = model.Tasks;
                job.FilePath = model.FilePath;
                job.Filename = model.FileMask ?? "";
                // The chosen output file type is stored in the job's FilterText field, since
                // report jobs set no filter text.
                job.FilterText = model.FileType;
                job.SeparateAbonents = model.SeparateAbonents;
                job.UploadDocument = model.DocumentUpload;
                // Stored as an integer: 1 unless the model's value is false, in which case 0.
                job.DocumentVisibility = model.DocumentVisibility != false ? 1 : 0;
                job.SendMail = model.SendMail;
                job.LinkedAbonentId = model.LinkedAbonentID;
                job.Email = model.Email ?? "";
                job.Subject = model.Subject ?? "";

                var id = listClass.Save(itm: job);
                return id > 0;
            }
        }

        /// <summary>
        /// Returns the SQL filter text for a filter name: CustomFilter for the custom label, an
        /// empty string for a name not in Filters, and otherwise the text that
        /// TariscopeFilterManager reads for a new standard or user filter info with the same name.
        /// </summary>
        public string LoadSQLFilter(string name)
        {
            if (name == ColumnHeaders[16])
            {
                return CustomFilter;
            }
            else
            {
                var filename = Filters.FirstOrDefault(x => x.Name == name);
                if (filename == null)
                {
                    return string.Empty;
                }
                var file = filename is StandardFilterInfo ? new StandardFilterInfo { Name = name } : new FilterInfo { Name = name };
                // The manager works on the Calls view in the current UI language, the same
                // arguments that LoadFilters uses, so names from Filters resolve here.
                var manager = new TariscopeFilterManager(TariscopeViewType.Calls.ToString(), Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName);
                return manager.Read(file).Filter.Filter;
            }
        }

        /// <summary>
        /// Rebuilds Filters in place when it already exists. The two pseudo-entries always come
        /// first, followed by the filters enumerated for the Calls view in the current UI language.
        /// </summary>
        public void LoadFilters()
        {
            if (Filters == null)
            {
                Filters = new List<FileInfoBase>();
            }
            else
            {
                Filters.Clear();
            }
            Filters.Add(new FilterInfo() { Name = ColumnHeaders[15] });
            Filters.Add(new FilterInfo() { Name = ColumnHeaders[16] });
            var manager = new TariscopeFilterManager(TariscopeViewType.Calls.ToString(), Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName);
            foreach (var item in manager.Enumerate())
            {
                Filters.Add(item);
            }
        }

        /// <summary>
        /// Returns whatever Jobs.Delete reports; unlike the toggle, run and stop methods,
        /// exceptions are not caught here.
        /// </summary>
        public bool DeleteTask(int id)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                return Jobs.Instance(cn: connection).Delete(id: id);
            }
        }

        /// <summary>
        /// Builds a query over the given abonent IDs. For example, "3, x,5" is reduced to "3,5",
        /// giving "SELECT ID FROM dbo.ab_mc_abonents WHERE ID IN (3,5)". An empty result uses -1 so
        /// the IN list is never empty and the statement stays valid SQL.
        /// </summary>
        private String GetSQLForAbonents(String Ids, Boolean IncludeAll)
        {
            Ids = ToNumericIdList(Ids);
            return $"SELECT {(IncludeAll ? "*" : "ID")} FROM dbo.ab_mc_abonents WHERE ID IN ({(String.IsNullOrWhiteSpace(Ids) ? "-1" : Ids)})";
        }

        /// <summary>
        /// Builds a query over the abonents of the given departments through
        /// dbo.ab_getabonentsfordepartment. For example, "2,7" becomes "WHERE (ID IN (SELECT ID
        /// FROM dbo.ab_getabonentsfordepartment(2)) OR ID IN (SELECT ID FROM
        /// dbo.ab_getabonentsfordepartment(7)))", and a single ID skips the OR list.
        /// </summary>
        private String GetSQLForDepartments(String Ids, Boolean IncludeAll)
        {
            Ids = ToNumericIdList(Ids);
            if (String.IsNullOrWhiteSpace(Ids))
            {
                return $"SELECT {(IncludeAll ? "*" : "ID")} FROM dbo.ab_mc_abonents WHERE ID IN (-1)";
            }

            // After ToNumericIdList, the string holds only integers joined by commas, so splitting
            // on "," cannot produce empty or non-numeric parts.
            if (Ids.Contains(","))
            {
                return $"SELECT {(IncludeAll ? "*" : "ID")} FROM dbo.ab_mc_abonents WHERE ({String.Join(" OR ", Ids.Split(new String[] { "," }, StringSplitOptions.RemoveEmptyEntries).Select(x => $"ID IN (SELECT ID FROM dbo.ab_getabonentsfordepartment({x}))").ToArray())})";
            }

            return $"SELECT {(IncludeAll ? "*" : "ID")} FROM dbo.ab_mc_abonents WHERE ID IN (SELECT ID FROM dbo.ab_getabonentsfordepartment({Ids}))";
        }

        /// <summary>
        /// Keeps only tokens that parse as Int32 after trimming and rewrites them in invariant
        /// form. For example, " 007,abc,,12" becomes "7,12". Null or whitespace input is returned
        /// unchanged, and input with no valid tokens yields "", which both callers treat as empty.
        /// </summary>
        private static String ToNumericIdList(String Ids)
        {
            if (String.IsNullOrWhiteSpace(Ids))
            {
                return Ids;
            }

            return String.Join(",", Ids.Split(new String[] { "," }, StringSplitOptions.RemoveEmptyEntries)
                .Select(x => Int32.TryParse(x.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out var id) ? id.ToString(CultureInfo.InvariantCulture) : null)
                .Where(x => x != null));
        }
    }
}
