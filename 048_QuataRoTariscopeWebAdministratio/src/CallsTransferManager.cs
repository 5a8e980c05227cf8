/*
 * Imports CDR (call detail record) files from a local folder into the parser chosen for one PBX
 * device, on a background thread, and reports progress through a shared status object. GetDevices
 * and GetDeviceInfo list the nodes and PBX devices a caller can choose from. Start resets the
 * counters and Status, then launches Transfer on a new thread. Transfer writes audit entries,
 * records the newest existing call ID, prepares the parser and feeds every file in the folder to
 * it in 64 KB blocks. The parser's NewCall event increments AddedRecords, and each block that
 * fails to parse increments ParseBlockErrors.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CallsTransferManager
    {
        /// <summary>
        /// Each read takes up to 65536 bytes, so a 150000-byte file reaches the parser as blocks of
        /// 65536, 65536 and 18928 bytes.
        /// </summary>
        private const int ReadBlockSize = 65536;
        public int AddedRecords = 0;
        /// <summary>
        /// Counts blocks whose ParseBlock call threw; such a block is skipped and reading of the
        /// same file continues.
        /// </summary>
        public int ParseBlockErrors = 0;
        

        /// <summary>
        /// Shared between the caller and the worker thread; Start calls Reset on it, so it must be
        /// assigned before Start is called.
        /// </summary>
        public CallsTransferStatusModel Status;

        /// <summary>
        /// Returns every file in the folder regardless of extension, or an empty list when the
        /// folder does not exist.
        /// </summary>
        public List<CDRFileModel> GetCDRs(string temppath)
        {
            var ret = new List<CDRFileModel>();
            if (!Directory.Exists(temppath)) return ret;
            foreach (var item in Directory.GetFiles(temppath))
            {
                FileInfo fi = new FileInfo(item);
                // Size is whole kilobytes truncated by integer division, so 1500 bytes shows "1
                // KB" and anything under 1024 bytes shows "0 KB"; SizeB keeps the exact length for
                // the progress calculation.
                ret.Add(new CDRFileModel() { Date = fi.LastWriteTime, Name = fi.Name, FullName = item, Extension = fi.Extension, Size = string.Format("{0} KB", fi.Length / 1024), SizeB = fi.Length });
            }
            return ret;
        }

        /// <summary>
        /// A device gets IsAllowed true only when its ID equals selected, so at most the chosen
        /// device is marked.
        /// </summary>
        public List<AllowedNodeModel> GetDevices(int selected = 0)
        {
            var ret = new List<AllowedNodeModel>();
           
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    foreach (var item in DAL.Nodes.Instance(con).Load())
                    {
                        var node = new AllowedNodeModel() { ID = item.ID, NodeName = item.Name};
                        foreach (var pbx in PBXs.Instance(con).Load(item))
                        {
                            node.AllowedDevices.Add(new AllowedDeviceModel() { ID = pbx.ID, NodeID=item.ID, DeviceName = pbx.Name, IsAllowed = selected == pbx.ID });
                        }
                        ret.Add(node);
                    }
                }
            
            return ret;
        }

        public DeviceInfoModel GetDeviceInfo(int id)
        {
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    var dev = PBXs.Instance(con).Details(id);
                    if (dev != null) 
                    return new DeviceInfoModel() { ID = dev.ID, NodeID= dev.NodeID, Name = dev.Name, Type = dev.PBXType };
                }
            return null;
        }

        /// <summary>
        /// Returns at once; the import runs on a highest-priority thread, and id and temppat travel
        /// as an anonymous object.
        /// </summary>
        public void Start(int id, string temppat)
        {
            AddedRecords = 0;
            ParseBlockErrors = 0;
            Status.Reset();
            Thread loader = new Thread(new ParameterizedThreadStart(Transfer)) { Priority = ThreadPriority.Highest };
            loader.Start(new { id, temppat });
        }

        private void Transfer(object param)
        {
            // The dynamic reads depend on the anonymous object's member names id and temppat built
            // in Start.
            int PbxId = ((dynamic)param).id;
            string temppath = ((dynamic)param).temppat;
                int? year = null;
                Status.Wait = false;
                Status.InAction = true;

                try
                {

                    using (var con = TariscopeSettings.Connection.GetConnection())
                    {
                        AuditInfoController.Instance(con).Add(AuditEventTypeEnum.Other, string.Empty, string.Format("Started manual calls transfer from local CDR source PbxId={0}", PbxId));
                        // Taken before any parsing, so LastID holds the highest call ID for this
                        // PBX that existed before the transfer; it stays unchanged when the PBX
                        // has no calls.
                        using (var Command = CallItems.Instance(con).GetCommand(string.Format("SELECT TOP 1 ID FROM dbo.viCalls WHERE PbxId={0} ORDER BY ID DESC", PbxId)))
                        {
                            using (var Reader = Command.ExecuteReader())
                            {
                                if (Reader.Read()) Status.LastID = Reader.GetInt64(0);
                            }
                        }
                    }

                    var parser = ParsersFactory.GetParser(PbxId, TariscopeSettings.Connection.ConnectionString);
                    // Without a parser the method returns from inside the try, so neither the
                    // completion audit nor the final status lines below run.
                    if (parser == null)
                    {
                        Status.InAction = false;
                        Status.Completed = true;
                        Status.HasError = true;
                        Status.Progress = 100;
                        Status.ErrorType = 0;
                        return;
                    }
                    // Subscribed before any block is parsed, so every call the parser raises is
                    // counted in AddedRecords.
                    parser.NewCall += ThisPBXModuleNewCall;

                    bool supportedYear = true;
                    // If IsSupported throws, supportedYear stays true and the year is still sent.
                    try 
                    { 
                        supportedYear = parser.IsSupported(PbxParserFeature.NoYear); 
                    }
                    catch 
                    { 
                    }

                    if (supportedYear)
                    {
                        year = DateTime.Now.Year;
                    }

                    if (year != null)
                    {
                        parser.CustomCommand(new[] { "SETYEAR", year.Value.ToString() });
                    }

                    List<CDRFileModel> cdrs = GetCDRs(temppath);

                    long totalsize = cdrs.Sum(x => x.SizeB);
                    long parsedsize = 0;
                    Status.StartTime = DateTime.Now;
                    AddedRecords = 0;
                    Status.TotalFiles = cdrs.Count;
                    Status.TotalSizeKB = totalsize / 1024;

                    foreach (var file in cdrs)
                    {
                        // A failure on one file sets error type 1 and its message, but the loop
                        // goes on to the next file, and a later failure overwrites the message.
                        try
                        {
                            Boolean eof = false; //flag zastavujici nacitani jednotlivych bloku pri prekroceni rozsahu datasetu


                            using (FileStream br = new FileStream(file.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                            {
                                using (BinaryReader bread = new BinaryReader(br))
                                {
                                    while (!eof)
                                    {
                                        // ReadBytes returns a shorter array for the last block and
                                        // an empty one at end of file, which ends the loop.
                                        var buf = bread.ReadBytes(ReadBlockSize);
                                        long bytes = buf.Length; //nasel jsem konec souboru?

                                        if (bytes == 0)  //konec souboru
                                        {
                                            eof = true;  //ukoncovaci podminka
                                        }
                                        else
                                        {
                                            parsedsize += bytes;


                                            try { parser.ParseBlock(buf); }
                                            catch { Interlocked.Increment(ref ParseBlockErrors); }

                                            // Progress is a percentage of all listed bytes: with
                                            // 200000 bytes in total, after 131072 bytes it is
                                            // 13107200 / 200000 = 65.
                                            Status.Progress = (int)((parsedsize * 100) / totalsize);
                                        }

                                    }
                                }
                            }

                            // Counts only files read to the end without an exception outside
                            // ParseBlock.
                            Status.FilesProcessed++;
                        }
                        catch (Exception ex)
                        {
                            Status.InAction = false;
                            Status.Completed = true;
                            Status.HasError = true;
                            Status.ErrorType = 1;
                            Status.Message = ex.Message;
                        }
                    }
                    parser.Close();
                }
                catch (Exception ex)
                {
                    // Failures outside the per-file handling, such as the database query or parser
                    // setup, are reported as error type 2.
                    Status.InAction = false;
                    Status.Completed = true;
                    Status.HasError = true;
                    Status.ErrorType = 2;
                    Status.Message = ex.Message;
                }
                using (var con = TariscopeSettings.Connection.GetConnection())
                {
                    // Runs after success or after either catch and reports the final AddedRecords
                    // count.
                    AuditInfoController.Instance(con).Add(AuditEventTypeEnum.Other, string.Empty, string.Format("Completed manual calls transfer from local CDR source PbxId={0}, Records added: {1}", PbxId, this.AddedRecords));
                }
                // These final lines run after both catch blocks and keep any error flagged above.
                Status.InAction = false;
                Status.Completed = true;
        }

        private void ThisPBXModuleNewCall(object sender, NewCallEventArgs e)
        {
            // The handler runs on the thread that raises the event, so Interlocked keeps the
            // counter consistent for threads reading it.
            Interlocked.Increment(ref AddedRecords);
        }
    }
}
