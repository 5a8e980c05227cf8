/*
 * Serves the signed-in user's issue pages: the issue list, a chat for each issue with messages and
 * file attachments, closing issues, and exporting either the issue list or one chat to a file.
 * Filter and sort state for the list is kept in cookies, which issueStoreDataManager reads at the
 * start of each list action and writes back through the response. Chat, message, close and
 * attachment actions run behind the AccessIssue service filter. Export takes two requests: a POST
 * writes a temp file and stores its path in the session, then a GET must present that same path,
 * which is checked, read, deleted and returned.
 */
using System;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;


namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [Microsoft.AspNetCore.Authorization.Authorize(Policy = "adminandissue")]
    public class IssueController : BaseManagementController
    {
        private readonly UserManager<TariscopeUser> userManager;
        private readonly Managers.IssueManager issueManager;
        private readonly Managers.IssueStoreDataManager issueStoreDataManager;
        private readonly Managers.IssueChatManager issueChatManager;
        /// <summary>
        /// These flags are set only by the export event handlers while manager.Save runs. They
        /// start false for each controller instance, so an export whose manager never raises
        /// ExportResult reports Success = false.
        /// </summary>
        private bool ExportSuccess = false, ExportSuccessChat = false;
        /// <summary>
        /// Both export flows use this one session key, so a later issue or chat export replaces the
        /// path stored by an earlier one.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeIssueExportFile";


        public IssueController(UserManager<TariscopeUser> userManager, Managers.IssueStoreDataManager issueStoreDataManager, Managers.IssueManager issueManager, Managers.IssueChatManager issueChatManager)
        {
            this.userManager = userManager;
            this.issueStoreDataManager = issueStoreDataManager;
            this.issueManager = issueManager;
            this.issueChatManager = issueChatManager;
        }


        [Route("Issue/Your")]
        [HttpGet]
        public IActionResult YourIssues()
        {
            // ReadCookies loads the saved list state before the ActiveOnly cookie is read. That
            // cookie holds either "checked" or an empty string, matching what SetActive writes,
            // and it is passed to the view unchanged.
            issueStoreDataManager.ReadCookies(Request, Response);

            ViewBag.ActiveOnly = issueStoreDataManager.ReadCookie(Request, Response, "ActiveOnly", "checked");

            return View("YourIssues");
        }


        [Route("Issue/GetYourIssues")]
        [HttpGet]
        public async System.Threading.Tasks.Task <IActionResult> SearchIssues(string Search)
        {
            var user = await userManager.GetUserAsync(User);

            issueStoreDataManager.ReadCookies(Request, Response);

            // These are read after ReadCookies, so they reflect the cookies sent with this
            // request.
            ViewBag.SortColName = issueStoreDataManager.SortColumnName;
            ViewBag.SortDir = issueStoreDataManager.IsAsc;

            var package = 
                issueManager.LoadForUser(
                    user.Email,
                    !string.IsNullOrWhiteSpace(issueStoreDataManager.ReadCookie(Request, Response, "ActiveOnly", "checked")),
                    true
                );

            package.Issues = issueStoreDataManager.Sort(issueStoreDataManager.Search(package.Issues, Search));

            return PartialView("IssuesTable", package);
        }       


        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            issueStoreDataManager.ReadCookies(Request, Response);
            // Cookies are read first so the manager holds this request's sort state before SetSort
            // writes the new one to the response.
            issueStoreDataManager.SetSort(Response, colName);

            return Json(new { Success = true });
        }


        [HttpPost]
        public IActionResult SetActive(bool check)
        {
            issueStoreDataManager.ReadCookies(Request, Response);
            // An unchecked box is stored as an empty string, which SearchIssues and Export treat
            // as "all issues" through IsNullOrWhiteSpace.
            issueStoreDataManager.WriteCookie(Response, "ActiveOnly", check ? "checked" : "");

            return Json(new { Success = true });
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [Route("Issue/Chat/{ID:int}")]
        [HttpGet]
        public ActionResult Chat(int ID, string BackUrl = "/Issue/Your")
        {
            // Localized status texts are assigned on every call, before GetChatModel, so they are
            // in place when the model is built.
            issueManager.ClosedByAbonent = Resources.Resource.IssueStatusClosedByAbonent;
            issueManager.ClosedByAdmin = Resources.Resource.IssueStatusClosedByAdmin;
            issueManager.Open = Resources.Resource.IssueStatusOpen;

            // Defaults to the issue list when the caller gives no BackUrl.
            ViewBag.BackUrl = BackUrl;

            return View(issueManager.GetChatModel(ID));
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [Route("Issue/LoadMessage/{ID:int}/{LastID:int}")]
        [HttpPost]
        public Microsoft.AspNetCore.Mvc.JsonResult LoadMessage(int ID, int LastID)
        {
            // Localized read-state and number labels are assigned before GetMessages builds the
            // message package.
            issueManager.Readed = Resources.Resource.IssueMessageReaded;
            issueManager.NotReaded = Resources.Resource.IssueMessageNotReaded;
            issueManager.AbonentNumber = Resources.Resource.IssueAbonentNumber;

            var package = issueManager.GetMessages(ID, LastID);

            // Load is false when no messages come back. LastMessageID is returned so the client
            // can pass it as LastID on the next request.
            return Json(new { Load = package.MessagesCount > 0, LastMessageID = package.LastMessageID, Messages = package.Messages, Closed = package.Closed });
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [Route("Issue/TypeMessage/{ID:int}")]
        [HttpPost]
        public async System.Threading.Tasks.Task <Microsoft.AspNetCore.Mvc.IActionResult> TypeMessage(int ID, string Message)
        {
            // Blank messages are rejected before the user lookup and return Success = false.
            if(string.IsNullOrWhiteSpace(Message)) return Json(new { Success = false });

            var user = await userManager.GetUserAsync(User);

            return Json(new { Success = issueManager.TypeMessage(ID, user.Email, Message) });
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [Route("Issue/TypeMessagePlus/{ID:int}")]
        [HttpPost]
        public async System.Threading.Tasks.Task <Microsoft.AspNetCore.Mvc.IActionResult> TypeMessagePlus(int ID)
        {
            var user = await userManager.GetUserAsync(User);

            string FilePath;

            try
            {
                // Only the first uploaded file is used. With no files, Files[0] throws and the
                // catch returns the exception message.
                IFormFile uploadedFile = Request.Form.Files[0];

                // GetFileName drops any directory part of the client-supplied name, so the copy
                // lands directly in the system temp folder. FileMode.Create replaces a file of the
                // same name that is already there.
                FilePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(uploadedFile.FileName));

                using (var fileStream = new System.IO.FileStream(FilePath, System.IO.FileMode.Create))
                {
                    await uploadedFile.CopyToAsync(fileStream);
                }
            }
            catch(System.Exception e)
            {
                return Json(new { Success = false, ErrorMessage = e.Message }); 
            }


            // The message text comes from the same form as the file, and the saved temp path is
            // passed to TypeMessagePlus.
            return this.Json(new { Success = issueManager.TypeMessagePlus(ID, user.Email, Request.Form["Message"], FilePath) });
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [Route("Issue/Close/{ID:int}")]
        [HttpPost]
        public Microsoft.AspNetCore.Mvc.JsonResult Close(int ID, string Reason) 
        {
            // The literal string "null" is treated like an empty reason, and both become the
            // localized no-comment text.
            if(string.IsNullOrWhiteSpace(Reason) || Reason == "null")
                Reason = Resources.Resource.IssueNoComment;

            // Only a successful CloseIssue is logged, but the response reports Success = true in
            // both cases.
            if(issueManager.CloseIssue(ID, Reason))
                Helpers.LogHelper.WriteStatus(
                    User,
                    this, 
                      string.Format("Issue (id: {0}) was closed.", ID)
                );

            return Json(new { Success = true }); 
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [Route("Issue/GetAttachment/{ID:int}/{AttachmentID:int}")]
        [HttpGet]
        public ActionResult GetAttachment(int ID, int AttachmentID) 
        {
            var attachment = issueManager.LoadAttachment(ID, AttachmentID);

            // When Readed is false the response is 404. Otherwise the download name is
            // AttachmentName and AttachmentType joined with no separator.
            if(!attachment.Readed)
                return NotFound();
            else
                return File(attachment.Attachment, "application/octet-stream", attachment.AttachmentName + attachment.AttachmentType); 
        }


        [HttpPost]
        public async System.Threading.Tasks.Task <IActionResult> Export(string type)
        {
            try
            {
                var user = await userManager.GetUserAsync(User);

                issueStoreDataManager.ReadCookies(Request, Response);

                issueStoreDataManager.ForExport = issueManager.LoadForUser(
                    user.Email,
                    !string.IsNullOrWhiteSpace(issueStoreDataManager.ReadCookie(Request, Response, "ActiveOnly", "checked")),
                    false
                ).Issues;

                // Column headers are localized before Save so the exported file uses them.
                LocalizationForExport();

                var manager = new Export.TariscopeExportFileManager();

                // The handler has to be attached before Save is awaited, because it is the only
                // thing that sets ExportSuccess.
                manager.ExportResult += ManagerExportResult;

                string ExportFilePath = Managers.Managers.TempPathManager.GetTempFileName(type);

                // Any unrecognized type falls back to Excel, so type "doc" produces an Excel
                // export. For "csv", ".txt" is appended to the temp name.
                switch(type)
                {
                    case "html":
                        issueStoreDataManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        issueStoreDataManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        issueStoreDataManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        issueStoreDataManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(issueStoreDataManager.Format, issueStoreDataManager, ExportFilePath);

                Helpers.LogHelper.WriteStatus(
                   User,
                   this, 
                   "Export issues to " + type + "."
                );
                // The stored path lets DownloadExport accept this file only. The same path reaches
                // the client in the ErrorMessage field.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                        
                return Json(new { Success = ExportSuccess, ErrorMessage = ExportFilePath });
            }
            catch(Exception e)
            {
                // Failures return the exception message and stack trace as JSON instead of
                // throwing.
                return Json(new { Success = false, ErrorMessage = e.Message, StackTrace = e.StackTrace });
            }
        }


        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_issue")
        {  
            // Three checks must all pass: the path is non-blank, it resolves inside the export
            // temp folder for this type, and it equals the last export path in the session. The
            // bytes are read into memory before the file is deleted.
            if(!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {  
                var bytes = System.IO.File.ReadAllBytes(file);

                if(System.IO.File.Exists(file))
                    System.IO.File.Delete(file);

                // Year, month, day, hour, minute and second are joined without padding or
                // separators, so month 3 and day 5 appear as "35". The extension is type itself,
                // so a csv export stored as ".txt" is served as ".csv".
                return File(bytes, "application/octet-stream", $"{filename}_{ DateTime.Now.Year }{ DateTime.Now.Month }{ DateTime.Now.Day }{ DateTime.Now.Hour }{ DateTime.Now.Minute }{ DateTime.Now.Second }.{type}" ); 
            }

            // No file is returned when any check fails.
            return null; 
        }


        [Microsoft.AspNetCore.Mvc.ServiceFilter(typeof(Filters.AccessIssue))]
        [HttpPost]
        public async System.Threading.Tasks.Task <IActionResult> ExportChat(int ID, string type)
        {
            try
            {
                issueChatManager.ForExport = issueChatManager.GetChat(ID);

                var manager = new Export.TariscopeExportFileManager();

                manager.ExportResult += ManagerExportResultChat;

                string ExportFilePath = Managers.Managers.TempPathManager.GetTempFileName(type);

                switch(type)
                {
                    case "html":
                        issueChatManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        issueChatManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        issueChatManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        issueChatManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(issueChatManager.Format, issueChatManager, ExportFilePath);

                Helpers.LogHelper.WriteStatus(
                   User,
                   this, 
                   $"Export chat (id: {ID}) to {type}."
                );
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                        
                return Json(new { Success = ExportSuccessChat, ErrorMessage = ExportFilePath });
            }
            catch(Exception e)
            {
                return Json(new { Success = false, ErrorMessage = e.Message, StackTrace = e.StackTrace });
            }
        }


        [HttpGet]
        public FileResult DownloadExportChat(string file, string type, string filename = "Export_chat")
        {  
            // Same checks as DownloadExport; only the default download name differs.
            if(!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {  
                var bytes = System.IO.File.ReadAllBytes(file);

                if(System.IO.File.Exists(file))
                    System.IO.File.Delete(file);

                return File(bytes, "application/octet-stream", $"{filename}_{ DateTime.Now.Year }{ DateTime.Now.Month }{ DateTime.Now.Day }{ DateTime.Now.Hour }{ DateTime.Now.Minute }{ DateTime.Now.Second }.{type}" ); 
            }

            return null; 
        }


        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            try
            {
                string dir = System.IO.Path.GetDirectoryName(Managers.Managers.TempPathManager.GetTempFileName(type));
                // An empty directory part falls back to the current directory.
                string baseDir = System.IO.Path.GetFullPath(string.IsNullOrEmpty(dir) ? "." : dir);

                if(!baseDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                    baseDir += System.IO.Path.DirectorySeparatorChar;

                string fullPath = System.IO.Path.GetFullPath(file);

                return fullPath.StartsWith(baseDir, StringComparison.Ordinal);
            }
            catch(Exception)
            {
                // Any exception, for example from a malformed path, counts as outside the folder.
                return false;
            }
        }


        [NonAction]
        private void ManagerExportResult(object sender, Export.ExportResultEventArgs e)
        { 
            // Records the outcome that the export manager reports for an issue-list export.
            ExportSuccess = e.Successful;
        }


        [NonAction]
        private void ManagerExportResultChat(object sender, Export.ExportResultEventArgs e)
        { 
            // Records the outcome that the export manager reports for a chat export.
            ExportSuccessChat = e.Successful;
        }


        [NonAction]
        private void LocalizationForExport()
        {
            // Overwrites header entries by index, so ColumnNames must already hold at least five
            // entries, in this order: number, start date, end date, AbonentId, status.
            issueStoreDataManager.ColumnNames[0] = Resources.Resource.IssueNumber;
            issueStoreDataManager.ColumnNames[1] = Resources.Resource.IssueStartDate;
            issueStoreDataManager.ColumnNames[2] = Resources.Resource.IssueEndDate;
            issueStoreDataManager.ColumnNames[3] = Resources.Resource.IssueAbonentId;
            issueStoreDataManager.ColumnNames[4] = Resources.Resource.IssueStatus;
        }
    }
}
