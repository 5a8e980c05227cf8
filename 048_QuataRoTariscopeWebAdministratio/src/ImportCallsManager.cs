/*
 * Imports call detail records from files in a temporary folder into the database by running a
 * chosen script over them. GetFiles, GetDevices and GetDeviceInfo supply the UI with file and PBX
 * lists. Start resets the counters and Status, then launches Import on a new thread. Import
 * resolves and compiles the script, runs it over the folder's files, and records the outcome in
 * Status and in an audit entry. Each item the script produces raises ItemAdded, which saves calls
 * or services through a fresh connection and counts them in AddedRecords. Status, the counters and
 * _pbxId are shared between the caller's thread and the import thread.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.ScriptedImport.Languages;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ImportCallsManager
    {
        /// <summary>
        /// Progress object that callers read while the import thread writes to it; it must be
        /// assigned before Start, which calls Reset on it.
        /// </summary>
        public CallsTransferStatusModel Status;
        private const string ImportLogHub = "Import";
        /// <summary>
        /// Name under which the selected PBX ID is handed to the script through the language host.
        /// </summary>
        private const string PbxIdScriptVariableName = "PBXID";

        /// <summary>
        /// Lists every file directly inside temppath, without searching subfolders; a missing
        /// folder yields an empty list rather than an exception.
        /// </summary>
        public List<CDRFileModel> GetFiles(string temppath)
        {
            var r = new List<CDRFileModel>();
			if (!Directory.Exists(temppath))
				return r;
            
            foreach(var filename in Directory.GetFiles(temppath))
            {
                FileInfo fileInfo = new FileInfo(filename);

                // Size is whole kilobytes by integer division, so 1500 bytes shows as "1 KB" and
                // 500 bytes as "0 KB"; SizeB keeps the exact length.
                r.Add(new CDRFileModel
                {
                    Date = fileInfo.LastWriteTime,
                    Name = fileInfo.Name,
                    FullName = filename,
                    Extension = fileInfo.Extension,
                    Size = $"{fileInfo.Length / 1024} KB",
                    SizeB = fileInfo.Length,
                });
            }
            return r;
        }
        /// <summary>
        /// Builds a node tree holding each node's PBXs, all loaded over one connection; only the
        /// PBX whose ID equals selected gets IsAllowed, so the default 0 marks none unless a PBX
        /// has ID 0.
        /// </summary>
        public List<AllowedNodeModel> GetDevices(int selected = 0)
        {
            List<AllowedNodeModel> r = new List<AllowedNodeModel>();
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var n in DAL.Nodes.Instance(cn).Load())
                {
                    var node = new AllowedNodeModel { ID = n.ID, NodeName = n.Name };
                    foreach (var p in PBXs.Instance(cn).Load(n))
                    {
                        node.AllowedDevices.Add(new AllowedDeviceModel { ID = p.ID, NodeID = n.ID, DeviceName = p.Name, IsAllowed = selected == p.ID });
                    }
                    r.Add(node);
                }
            }
            return r;
        }

        /// <summary>
        /// Returns null when Details finds no PBX with that ID.
        /// </summary>
        public DeviceInfoModel GetDeviceInfo(int id)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var pbx = PBXs.Instance(cn).Details(id);
                if (pbx != null)
                    return new DeviceInfoModel { ID = pbx.ID, NodeID = pbx.NodeID, Name = pbx.Name, Type = pbx.PBXType };
            }
            return null;
        }

        /// <summary>
        /// Incremented by ScriptProcessor_ItemAdded for every item the script reports, including
        /// items whose save fails and items that are neither calls nor services.
        /// </summary>
        public int AddedRecords;
        public int ParseBlockErrors;
        /// <summary>
        /// PBX the current import writes to; Import sets it before the script is prepared, because
        /// both the script variable and every saved call read it.
        /// </summary>
        private int _pbxId;

        /// <summary>
        /// Resets the shared counters and returns at once; the work runs on a new foreground thread
        /// at highest priority, and the arguments travel as an anonymous object that Import reads
        /// through dynamic.
        /// </summary>
        public void Start(int id, string fileName, string temppat)
        {
            AddedRecords = 0;
            Status.Reset();
            ParseBlockErrors = 0;
            Thread thread = new Thread(Import)
            {
                Priority = ThreadPriority.Highest
            };
            thread.Start(new { id = id, fileName = fileName, temppat = temppat });
        }
        
        private void Import(dynamic param)
        {
            _pbxId = param.id;
            string fileName = param.fileName;
            string temppat = param.temppat;
            // These flags change before any work starts, so a caller polling Status sees the job
            // as running.
            Status.Wait = false;
            Status.InAction = true;
            // A null path (a name that resolves outside the Scripts folder) and a failed compile
            // both lead to the "Script error" branch.
            string scriptPath = ResolveScriptPath(fileName);
            var scriptAssembly = scriptPath == null ? null : InitializeAndPrepareScript(scriptPath);
            if (scriptAssembly != null)
            {
                var files = GetFiles(temppat);
                List<string> filenames = files.Select(x => x.FullName).ToList();
                // Loads the compiled assembly into the processor that InitializeAndPrepareScript
                // created, so that method must run first.
                _scriptProcessor.InitializeScriptFromAssembly(scriptAssembly);
                // An exception thrown by one file stops the files after it, and the run below is
                // then reported as completed with an error.
                RunScriptOnDataFiles(filenames);
                Status.StartTime = DateTime.Now;
                Status.TotalFiles = filenames.Count;
                Status.InAction = false;
                Status.Completed = true;
                // HasError comes only from RunScriptOnDataFiles; failed row saves are logged in
                // SaveCallItem and do not set it.
                Status.HasError = _dataFilesFailed;
                using (SqlConnection cn = TariscopeSettings.Connection.GetConnection()) // restore connection
                {
                    AuditInfoController.Instance(cn).Add(AuditEventTypeEnum.Insert, string.Empty,
                        $"Completed manual calls import from local source PbxId={_pbxId}, Records added: {AddedRecords}");
                }
            }
            else
            {
                // On this path no files are read and no audit entry is written.
                Status.StartTime = DateTime.Now;
                Status.TotalFiles = 0;
                Status.InAction = false;
                Status.Completed = true;
                Status.HasError = true;
                Status.Message = "Script error";
            }
        }

        private Scripting _scriptProcessor;
        private bool _dataFilesFailed;

        /// <summary>
        /// Both paths resolve "~/Scripts/" against the process's current directory and strip the
        /// literal "~\" segment; the ordinal prefix check rejects names that climb out, e.g.
        /// "..\x.cs" resolves beside the Scripts folder and gives null.
        /// </summary>
        private static string ResolveScriptPath(string fileName)
        {
            string scriptsFolder = Path.GetFullPath("~/Scripts/").Replace("~\\", "");
            string scriptPath = Path.GetFullPath("~/Scripts/" + fileName).Replace("~\\", "");
            return scriptPath.StartsWith(scriptsFolder, StringComparison.Ordinal) ? scriptPath : null;
        }


        /// <summary>
        /// Creates the language host and the script processor, passes the PBX ID to the script, and
        /// subscribes to ItemAdded before compiling; any exception is logged and reported as null.
        /// </summary>
        private Assembly InitializeAndPrepareScript(string scriptFilename)
        {
            try
            {
                var host = new LanguageExtender();
                host.SetProperty(PbxIdScriptVariableName, _pbxId);
                host.ConnectionString = TariscopeSettings.Connection.ConnectionString;

                _scriptProcessor = new Scripting(host, host);
                host.ItemAdded += ScriptProcessor_ItemAdded;
                return _scriptProcessor.Init(File.ReadAllText(scriptFilename));
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            return null;
        }

        /// <summary>
        /// One try spans the whole loop, so the first file that throws ends the run and its message
        /// becomes Status.Message.
        /// </summary>
        private void RunScriptOnDataFiles(List<string> dataFileNames)
        {
            _dataFilesFailed = false;
            try
            {
                foreach (var dataFileName in dataFileNames)
                {
                    _scriptProcessor.ProcessFromFile(dataFileName);
                }
            }
            catch (Exception e)
            {
                var q = e.Message;
                Logger.Exception(e);
                Status.Message = q;
                _dataFilesFailed = true;
            }
        }

        /// <summary>
        /// Runs for each item the script emits, and each item opens and disposes its own
        /// connection; an item that is neither a ServiceModel nor a CallModel is counted but not
        /// saved.
        /// </summary>
        public void ScriptProcessor_ItemAdded(object sender, ItemAddedEventArgs e)
        {
            AddedRecords++;
            e.Deferred = false;
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                if (e.NewItem is ServiceModel)
                {
                    
                    SaveServiceItem(e.NewItem as ServiceModel, cn);
                }
                else if (e.NewItem is CallModel)
                {
                    SaveCallItem(e.NewItem as CallModel, cn);
                }
            }
        }

        /// <summary>
        /// Takes the add-call command from the shared CallItems instance, or from a new CallItems
        /// when that returns null, binds it to cn and fills its parameters from the model plus the
        /// import's PBX ID, with returncall always 0. Any failure is logged and swallowed, so the
        /// script keeps going.
        /// </summary>
        public void SaveCallItem(CallModel newItem, SqlConnection cn)
        {
            var cmd = CallItems.Instance(cn).GetAddCallCommand(new CallItem());
            if (cmd == null)
                cmd = new CallItems(cn).GetAddCallCommand(new CallItem());
            try
            {
                cmd.Connection = cn;
                var pc = cmd.Parameters;
                pc["@pbxid"].Value = _pbxId;
                pc["@rectype"].Value = newItem.RecordType;
                pc["@calltype"].Value = newItem.CallType;
                pc["@originator"].Value = newItem.Originator;
                pc["@terminator"].Value = newItem.Terminator;
                pc["@calldatetime"].Value = newItem.CallDateTime;
                pc["@callseconds"].Value = newItem.CallDuration;
                pc["@dialnumber"].Value = newItem.DialNumber;
                pc["@clid"].Value = newItem.CLID;
                pc["@dnis"].Value = newItem.DNIS;
                pc["@ringtimeseconds"].Value = newItem.RingTime;
                pc["@terminatereason"].Value = newItem.ReasonId;
                pc["@authcode"].Value = newItem.AuthCode;
                pc["@projectcode"].Value = newItem.ProjectCode;
                pc["@cost"].Value = newItem.Cost;
                pc["@returncall"].Value = 0;
                pc["@servicename"].Value = newItem.ServiceName;

                // The command runs through ExecuteReader, and the returned reader is never read.
                cmd.ExecuteReader();
            }
            catch(Exception e)
            {
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Writes the service as a custom account charge, passing the literal 1 as it stands;
        /// unlike SaveCallItem, exceptions are not caught here.
        /// </summary>
        private void SaveServiceItem(ServiceModel newItem, SqlConnection cn)
        {
            Accounts.Instance(cn).AddCustomService(newItem.AbonentId, newItem.ServiceDate, newItem.ServiceId, newItem.Cost, 1, newItem.ServiceDescription, newItem.DNId);
        }
    }
}
