/*
 * Serves an abonent's own issues: creating one, listing open and archived ones, polling and
 * posting chat messages with attachments, closing, archiving and exporting a chat. Most actions
 * open a database connection per request and check AbonentHasPermision before reading or changing
 * an issue. The session links requests that must come in order: Upload stores the saved temp path,
 * which the Create POST accepts only if it matches. Likewise ExportChat stores the generated file
 * path, which DownloadExportChat alone will serve and then delete. Chat HTML is built on the
 * server by BuildMessage and returned as one string for the client to append.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using BLLissues = QuataRo.Tariscope.DAL.Issues;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    public class PersonalAreaIssuesController : BasePersonalAreaController
    {
        #region Private

        private readonly AbonentIssueManager abonentIssueManager;
        private readonly IssueChatManager issueChatManager;
        /// <summary>
        /// Session key for the path of the last file ExportChat produced; DownloadExportChat
        /// refuses any path that differs from the stored value.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopePersonalAreaIssuesExportFile";
        /// <summary>
        /// Session key for the temp path of the last attachment saved by Upload; the Create POST
        /// drops any AttachmentPath that differs from it.
        /// </summary>
        private const string UPLOAD_FILE_KEY = "TariscopePersonalAreaIssuesUploadFile";

        #endregion Private

        public PersonalAreaIssuesController(AbonentIssueManager abonentIssueManager,
                                            IssueChatManager issueChatManager,
                                            IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
            this.abonentIssueManager = abonentIssueManager;
            this.issueChatManager = issueChatManager;
        }

        [Route("PersonalArea/Service/Issues")]
        [NotFound("EnableIssues")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("PersonalArea/Service/Issues/Create")]
        [NotFound("EnableIssues")]
        public IActionResult Create()
        {
            // Issue types are loaded as an ID-to-Name map for the form's selector; ToDictionary
            // throws if two types share an ID.
            IssuesCreateModel model = new IssuesCreateModel();

            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                model.IssueTypes = new BLLissues(conn).LoadIssueTypes().ToDictionary(x => x.ID, y => y.Name);
            }

            // With no issue types defined there is nothing to pick, so the form is not shown at
            // all.
            if (model.IssueTypes == null || model.IssueTypes.Count == 0)
            {
                return NotFound();
            }
            return View(model);
        }

        [Route("PersonalArea/Service/Issues/Create")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public IActionResult Create(IssuesCreateModel model)
        {
            // A posted path survives only if it equals the one this session's Upload wrote. If the
            // session holds /tmp/a.pdf and the form sends /tmp/b.pdf, the path becomes null and
            // the issue is created without an attachment. With no upload in the session, GetString
            // returns null, so any non-null path is dropped.
            if (model.AttachmentPath != HttpContext.Session.GetString(UPLOAD_FILE_KEY)) model.AttachmentPath = null;
            int issueId = abonentIssueManager.CreateIssue(User.ID, model);
            LogHelper.WriteStatus(User, this, "Create a new issue");
            // The new issue's ID from CreateIssue sends the abonent straight to its chat page.
            return RedirectToAction("Chat", new { ID = issueId });
        }

        [Route("PersonalArea/Service/Issues/WithAttachment/{ID:int}")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public JsonResult WithAttachment(int ID)
        {
            bool WithAttachment = false;
            double Attachmentsize = 0;
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var type = new BLLissues(conn).DetailsIssueType(ID);
                // Attachments are offered only when the type allows them and has a positive size
                // limit. For example, UseAttachments true with a limit of 0 gives withAttachment
                // false and size 0.
                WithAttachment = type.UseAttachments && type.AttachmentSizeMB > 0;
                Attachmentsize = type.AttachmentSizeMB;
            }
            return Json(new { success = true, withAttachment = WithAttachment, size = Attachmentsize });
        }

        [Route("PersonalArea/Service/Issues/Upload/{ID:int}")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public async Task<JsonResult> Upload(int ID)
        {
            string FilePath = "";
            double AttachmentSizeMB = 0;
            try
            {
                using (var conn = TariscopeSettings.Connection.GetConnection())
                {
                    var type = new BLLissues(conn).DetailsIssueType(ID);
                    AttachmentSizeMB = type.AttachmentSizeMB;
                }
                // With no file in the form, the indexer throws and the catch below turns that into
                // a failure message.
                IFormFile file = Request.Form.Files[0];
                // Bytes are divided by 1,000,000, so the limit is in decimal megabytes. Against a
                // 5 MB limit, a 5,500,000-byte file gives 5.5 and is rejected, while exactly
                // 5,000,000 bytes passes. A limit of 0 rejects any non-empty file.
                if ((file.Length / (double)1000000) > AttachmentSizeMB)
                {
                    return Json(new
                    {
                        success = false,
                        message = string.Format(Resource.AddAttachBigMsg, AttachmentSizeMB)

                    });
                }
                // Only the client's bare file name is kept, because GetFileName strips directory
                // parts. The file lands in the system temp folder, and FileMode.Create overwrites
                // an existing file of the same name.
                FilePath = Path.Combine(Path.GetTempPath(), Path.GetFileName(file.FileName));
                using (var fileStream = new FileStream(FilePath, FileMode.Create))
                {
                    await file.CopyToAsync(fileStream);
                }
                // Remembering the path here is what lets the later Create POST accept this
                // attachment.
                HttpContext.Session.SetString(UPLOAD_FILE_KEY, FilePath);
                return Json(new
                {
                    success = true,
                    path = FilePath,
                    dname = @Resource.AddAttachName + " " + Path.GetFileName(FilePath)
                });
            }
            catch (Exception ex)
            {
                return Json(new
                {
                    success = false,
                    message = ex.Message
                });
            }
        }

        [Route("PersonalArea/Service/Issues/Chat/{ID:int}")]
        [NotFound("EnableIssues")]
        public IActionResult Chat(int ID)
        {
            // GetChat receives the current user's ID. A null result, for a missing issue or one
            // the manager won't return for this user, becomes a 404.
            IssueChatModel chat = abonentIssueManager.GetChat(User.ID, ID);
            if (chat == null)
            {
                return NotFound();
            }
            return View(chat);
        }

        [Route("PersonalArea/Service/Issues/Load")]
        [NotFound("EnableIssues")]
        [HttpGet]
        public IActionResult Load()
        {
            ViewBag.IssueTypes = abonentIssueManager.LoadTypes();

            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Each issue gets three extra count queries on one shared connection, so the cost
                // grows with the number of open issues.
                var issues = abonentIssueManager.Load(User.ID);
                var bll = BLLissues.Instance(conn);
                List<int> lst = new List<int>();

                foreach (var issue in issues)
                {
                    issue.MessagesCount = bll.GetTotalMessages(issue.ID);
                    issue.AbonentUnreadMessagesCount = bll.GetTotalUnreadMessagesForAbonent(issue.ID);
                    issue.AdminUnreadMessagesCount = bll.GetTotalUnreadMessagesForUser(issue.ID);
                    if(issue.AbonentUnreadMessagesCount > 0)
                    {
                        // Issues with messages the abonent has not read are collected by ID and
                        // handed to the table view alongside the list.
                        lst.Add(issue.ID);
                    }
                }

                ViewBag.IDsWithMessages = lst;

                return PartialView("Table", issues);
            }
        }

        [Route("PersonalArea/Service/Issues/Archive")]
        [NotFound("EnableIssues")]
        public IActionResult Archive()
        {
            return View();
        }

        [Route("PersonalArea/Service/Issues/Archive/Load")]
        [NotFound("EnableIssues")]
        [HttpGet]
        public IActionResult LoadArchive()
        {
            ViewBag.IssueTypes = abonentIssueManager.LoadTypes();
            // The archive table gets the same type list but no message counts or unread IDs.
            return PartialView("ArchiveTable", abonentIssueManager.LoadArchive(User.ID));
        }

        [Route("PersonalArea/Service/Issues/Chat/{ID:int}/LoadMessage/{LastID:int}")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public JsonResult LoadMessage(int ID, int LastID)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = new BLLissues(conn);
                // Issue ownership is checked before any message is read or marked.
                if (!bll.AbonentHasPermision(User.ID, ID))
                {
                    return Json(new { success = false, message = Resource.IssuesNoPermisionMsg });
                }

                // LastID is the client's cursor. The returned lastid is the ID of the last message
                // in this batch, or the incoming value unchanged when the batch is empty. For
                // example, a client sending 40 that receives 41 and 42 gets back 42; with no new
                // messages it gets 40.
                var messages = bll.LoadMessages(ID, LastID);
                if (messages.Count > 0)
                {
                    LastID = messages.Last().ID;
                }

                foreach (var msg in messages)
                {
                    // Attachment name and type are copied from GetAttachment called with false, so
                    // BuildMessage can show the file name in the link.
                    if (msg.AttachmentID != null)
                    {
                        var att = bll.GetAttachment((int)msg.AttachmentID, false);
                        msg.AttachmentName = att.AttachmentName;
                        msg.AttachmentType = att.AttachmentType;
                    }
                }

                // Messages without an AbonentReadDate are marked read via
                // UpdateMessageReadedDate(id, true) as they are delivered. The rendered HTML uses
                // UserReadDate for its read tick, so this marking does not change the markup
                // returned here.
                foreach (var msgid in messages.Where(i => i.AbonentReadDate == null).Select(i=> i.ID))
                {
                    bll.UpdateMessageReadedDate(msgid, true);
                }

                List<string> str = new List<string>();
                foreach (var message in messages)
                {
                    str.Add(BuildMessage(message));
                }
                // success is false whenever no new messages arrived, not only on error. close is
                // true once the issue's status is anything other than Open.
                return Json(new
                {
                    success = messages.Count > 0,
                    lastid = LastID,
                    data = string.Join("", str),
                    close = bll.DetailsIssue(ID).Status != IssueStatusEnum.Open
                });
            }
        }

        [Route("PersonalArea/Service/Issues/Chat/{ID:int}/TypeMessage")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public JsonResult TypeMessage(int ID, string Message)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = BLLissues.Instance(conn);
                if (!bll.AbonentHasPermision(User.ID, ID))
                {
                    return Json(new { success = false, message = Resource.IssuesNoPermisionMsg });
                }

                // Write's result counts as success only when it is positive.
                int Result = bll.Write(User.ID, ID, Message);
                return Json(new { success = Result > 0 });
            }
        }

        [Route("PersonalArea/Service/Issues/Chat/{ID:int}/TypeMessagePlus")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public async Task<JsonResult> TypeMessagePlus(int ID)
        {
            string FilePath = "";
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = BLLissues.Instance(conn);
                if (!bll.AbonentHasPermision(User.ID, ID))
                {
                    return Json(new { success = false, message = Resource.IssuesNoPermisionMsg });
                }

                double size;
                // The size limit comes from the issue's own type, not from a type ID sent by the
                // client as in Upload.
                var issue = bll.DetailsIssue(ID);
                try
                {

                    var type = bll.DetailsIssueType(issue.TypeID);
                    size = type.AttachmentSizeMB;


                    // A request without a file throws here and ends in the catch, so text-only
                    // messages belong to TypeMessage.
                    IFormFile file = Request.Form.Files[0];

                    // Same decimal-megabyte rule as Upload: file length divided by 1,000,000 is
                    // compared with the type's AttachmentSizeMB.
                    if ((file.Length / (double)1000000) > size)
                    {
                        return Json(new
                        {
                            success = false,
                            message = string.Format(Resource.AddAttachBigMsg, size)

                        });
                    }
                    FilePath = Path.Combine(Path.GetTempPath(), Path.GetFileName(file.FileName));
                    using (var fileStream = new FileStream(FilePath, FileMode.Create))
                    {
                        await file.CopyToAsync(fileStream);
                    }
                }
                catch (Exception ex)
                {
                    return Json(new
                    {
                        success = false,
                        message = ex.Message
                    });
                }

                // id stays null unless a saved temp file is found. In that case Write records the
                // message with no attachment.
                int? id = null;
                if (!string.IsNullOrWhiteSpace(FilePath))
                {
                    if (System.IO.File.Exists(FilePath))
                    {
                        byte[] data;
                        using (System.IO.Stream streamFile = new System.IO.FileStream(FilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read))
                        {
                            data = System.IO.File.ReadAllBytes(FilePath);
                            streamFile.Read(data, 0, Convert.ToInt32(streamFile.Length));
                            streamFile.Close();
                            // The temp copy is removed once its bytes are in memory, so
                            // attachments live only in the database after this point.
                            System.IO.File.Delete(FilePath);
                        }

                        // The name is stored split into base and extension; "report.pdf" becomes
                        // "report" and ".pdf". GetAttachment and BuildMessage join them back
                        // together for display and download.
                        id = bll.UploadAttachment(
                            System.IO.Path.GetFileNameWithoutExtension(FilePath),
                            System.IO.Path.GetExtension(FilePath),
                            data);
                    }
                }

                // The message text is read straight from the form field "Message", because this
                // action has no bound Message parameter.
                int Result = bll.Write(User.ID, ID, Request.Form["Message"], id);
                return Json(new { success = Result > 0 });
            }
        }

        [Route("PersonalArea/Service/Issues/Chat/{IssueID:int}/GetAttachment/{AttID:int}")]
        [NotFound("EnableIssues")]
        [HttpGet]
        public ActionResult GetAttachment(int IssueID, int AttID)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = BLLissues.Instance(conn);
                // The attachment is served only if the abonent may see the issue and the
                // attachment ID appears on one of that issue's messages, loaded with LastID -1. An
                // ID taken from another issue therefore yields 404 even when it exists.
                if (!bll.AbonentHasPermision(User.ID, IssueID) || !bll.LoadMessages(IssueID, -1).Any(m => m.AttachmentID == AttID))
                {                
                    return NotFound();
                }
                var att = bll.GetAttachment(AttID, true);
                // An attachment whose Readed flag is false is treated as not found.
                if (!att.Readed)
                {
                    return NotFound();
                }
                // The download name is the stored base name plus extension, sent as a generic
                // binary stream.
                return File(att.Attachment, "application/octet-stream", att.AttachmentName + att.AttachmentType);
            }
        }

        [Route("PersonalArea/Service/Issues/Chat/{ID:int}/Close")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public JsonResult Close(int ID, string Reason)
        {
            // Empty input and the literal text "null" both count as no reason given and are
            // replaced with the default comment.
            if (string.IsNullOrWhiteSpace(Reason) || Reason == "null")
            {
                Reason = Resource.IssueNoComment;
            }
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = BLLissues.Instance(conn);
                // ID 0 is rejected as well as issues the abonent cannot access; both give a bare
                // success false.
                if (!bll.AbonentHasPermision(User.ID, ID) || ID == 0)
                {
                    return Json(new { success = false });
                }
                // The status is set to ClosedByAbonent, which LoadMessage and Status then report
                // as closed.
                bll.CloseIssue(ID, IssueStatusEnum.ClosedByAbonent, Reason);
            }
            // Logging happens after the connection is disposed and only on the success path.
            LogHelper.WriteStatus(User, this, $"Closed the issue (id: {ID}).");
            return Json(new { success = true });
        }

        [Route("PersonalArea/Service/Issues/Status/{ID:int}")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public JsonResult Status(int ID)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = BLLissues.Instance(conn);
                if (!bll.AbonentHasPermision(User.ID, ID) || ID == 0)
                {
                    return Json(new { success = false });
                }
                var issue = bll.DetailsIssue(ID);
                // success here means "the issue is no longer open", not "the call worked". A
                // failed permission check also yields false, the same as an open issue.
                return Json(new { success = issue.Status != IssueStatusEnum.Open });
            }
        }

        [Route("PersonalArea/Service/Issues/Archive/{ID:int}")]
        [NotFound("EnableIssues")]
        [HttpPost]
        public JsonResult Archive(int ID)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var bll = BLLissues.Instance(conn);
                if (!bll.AbonentHasPermision(User.ID, ID) || ID == 0)
                {
                    return Json(new { success = false });
                }
                // Only this call changes the issue; the success result does not re-read its state.
                bll.ArchiveIssue(ID);
            }
            LogHelper.WriteStatus(User, this, $"Archived the issue (id: {ID}).");
            return Json(new { success = true });
        }

        /// <summary>
        /// Set by ManagerExportResultChat when the export manager raises ExportResult, and read
        /// after Save is awaited. It stays false unless that event reports Successful.
        /// </summary>
        bool ExportSuccessChat = false;

        [HttpPost]
        public async Task<IActionResult> ExportChat(int ID, string type)
        {
            try
            {
                using (var conn = TariscopeSettings.Connection.GetConnection())
                {
                    // The connection is used only for the permission check; the chat itself is
                    // loaded through issueChatManager.
                    if (!(BLLissues.Instance(conn).AbonentHasPermision(User.ID, ID)) || ID == 0)
                    {
                        return NotFound();
                    }
                }
                // The manager holds both the chat data (ForExport) and the chosen Format, and is
                // passed whole to Save.
                issueChatManager.ForExport = issueChatManager.GetChat(ID);

                var e = new TariscopeExportFileManager();

                e.ExportResult += ManagerExportResultChat;
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        issueChatManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output gets ".txt" appended to the temp path. The download name
                        // built later still ends in ".csv".
                        ExportFilePath += ".txt";
                        issueChatManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        issueChatManager.Format = ExportTo.Pdf;
                        break;
                    // "xlsx" and any unrecognised type both fall through to Excel.
                    case "xlsx":
                    default:
                        issueChatManager.Format = ExportTo.Excel;
                        break;
                }
                await e.Save(issueChatManager.Format, issueChatManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, $"Export chat (id: {ID}) to {type}.");
                // Storing the path in the session is what later authorises DownloadExportChat to
                // serve this exact file.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccessChat, filepath = ExportFilePath });
            }
            catch (Exception e)
            {
                // Failures return the exception message and stack trace in the JSON instead of an
                // HTTP error status.
                return Json(new { success = false, error = e.Message, source = e.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExportChat(string file, string type, string filename = "Export_chat")
        {
            // All three checks must pass: a non-empty path, a path inside the export temp folder
            // (via IsExportFile), and a path equal to the one saved in this session.
            if (!string.IsNullOrWhiteSpace(file) && IsExportFile(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    // The file is deleted after reading, so a second request for the same path
                    // fails when ReadAllBytes finds no file.
                    System.IO.File.Delete(file);
                }
                LogHelper.WriteStatus(User, this, "Exported the issue");
                return File(fileBytes, "application/octet-stream",
                string.Format($"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}"));
            }
            return null;
        }

        #region private

        [NonAction]
        private static bool IsExportFile(string file, string type)
        {
            // A fresh temp name for the type is asked for only to learn which folder export files
            // go to. Only folders are compared, case-insensitively, never file names.
            string exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            string fileFolder = Path.GetDirectoryName(Path.GetFullPath(file));
            // GetDirectoryName returns null for a root path; such a folder never matches.
            return exportFolder != null && string.Equals(fileFolder, exportFolder, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResultChat(object sender, ExportResultEventArgs e)
        {
            ExportSuccessChat = e.Successful;
        }

        [NonAction]
        private string BuildMessage(QuataRo.Tariscope.DAL.IssueMessage message)
        {
            string htmlMessage = "<div data-id=\"" + message.ID.ToString() + "\" class=\"clearfix\">";
            // Messages carrying a UserID are rendered as "MyMessage", left-aligned under that user
            // ID. All others are abonent messages, right-aligned with a read tick.
            string MessageType = string.IsNullOrWhiteSpace(message.UserID) ? "OtherMessage" : "MyMessage";
            // The tick's CSS class and its tooltip both depend on UserReadDate. The tooltip shows
            // the read time, or the not-read text when there is none.
            string cssON = message.UserReadDate != null ? "StatusReaded" : "";
            string title = message.UserReadDate != null ? string.Format(Resource.IssueReaded, message.UserReadDate.Value.ToString()) : @Resource.IssueNotReaded;

            if (MessageType == "MyMessage")
            {
                htmlMessage += "<!--admin msg--><div class=\"MessageData AlignLeft\"><span class=\"MessageName\">" + message.UserID + "</span>&nbsp;<span class=\"MessageDate\">" + message.RecDate.ToString() + "</span></div>";
            }
            else
            {
                htmlMessage += "<!--abonent msg--><div class=\"MessageData AlignRight\"><span class=\"glyphicon glyphicon-ok ReadStatus " + cssON + "\" aria-hidden=\"true\" title=\"" + title + "\"></span><span class=\"MessageDate\">" + message.RecDate.ToString() + "</span><span class=\"MessageName\">" + @Resource.IssueAbonentNumber + message.AbonentID.ToString() + "</span></div>";
            }
            // The message body is HTML-encoded before insertion into the markup.
            htmlMessage += "<div class=\"Message " + MessageType + "\"><p>" + System.Net.WebUtility.HtmlEncode(message.Message) + "</p></div><div class=\"clearfix\"></div>";
            if (message.AttachmentID != null)
            {
                string alignment = MessageType == "MyMessage" ? "AlignLeft" : "AlignRight";
                // The link targets the GetAttachment route for this issue and attachment. The
                // displayed name, base plus extension as filled in by LoadMessage, is
                // HTML-encoded.
                htmlMessage += "<div class=\"MessageAttachmentContainer MessageData " + alignment + "\"><a href=\"/PersonalArea/Service/Issues/Chat/" + message.IssueID.ToString() + "/GetAttachment/" + message.AttachmentID.Value.ToString() + "\" target=\"_blank\" class=\"MessageAttachmentLink\" style=\"cursor: pointer;\">" + System.Net.WebUtility.HtmlEncode(message.AttachmentName + message.AttachmentType) + "</a></div>";
            }
            // This closes the outer div opened with the message's data-id.
            htmlMessage += "<div class=\"MessageMargin\"></div></div>";
            return htmlMessage;
        }

        #endregion private
    }
}
