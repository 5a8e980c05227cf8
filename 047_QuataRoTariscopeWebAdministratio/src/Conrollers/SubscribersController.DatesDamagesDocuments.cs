/*
 * Serves the subscriber-card endpoints for plans, dates, damages, bills, documents, linked copies
 * and service charges, plus small lookups that return JSON or partial table views. Each action
 * reads route values or form fields and hands the work to the shared subscribersManager. When a
 * change succeeds, it writes a status entry through LogHelper and answers with a JSON object
 * carrying a success flag. Several write actions call CanManageAbonents first and return 403
 * before any data is touched. Uploaded files are copied into a fresh temporary directory, and that
 * path is what the manager receives. Node-scoped calls take the current node from the session
 * under NODE_ID_KEY.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
        #region Replacing a plan for all

        /// <summary>
        /// Moves every abonent of one node from the origin plan to the destination plan in a single
        /// call, using the list that GetAllAbonentsInNodeWithPlan returns for the current server
        /// time.
        /// </summary>
        [Route("Subscribers/ReplaceSelectedPlanForAll/{NodeID:int}/{OriginPlanID:int}/{DestinationPlanID:int}")]
        [HttpPost]
        public IActionResult ReplaceSelectedPlanForAll(int NodeID, int OriginPlanID, int DestinationPlanID)
        {
            var abonents = subscribersManager.GetAllAbonentsInNodeWithPlan(NodeID, OriginPlanID, DateTime.Now);
            // An empty selection skips both the replacement and the log entry, but the response
            // still reports success, so the client cannot tell "nothing matched" from "some
            // replaced". With 3 matching abonents, the log reads "Replaced a rate plan for 3
            // abonents".
            if (abonents.Count > 0)
            {
                subscribersManager.ReplacePlanForAbonents(abonents, DestinationPlanID);

                LogHelper.WriteStatus(User, this, $"Replaced a rate plan for {abonents.Count} abonents in the node (id: {NodeID}) from plan (id: {OriginPlanID}) to plan (id: {DestinationPlanID})");
            }

            return Json(new { success = true });
        }

        #endregion

        #region Save Dates

        /// <summary>
        /// Applies the same posted dates to every ID in the IDs string, which IDsToList turns into
        /// a list. Permission is checked for the whole list before the loop, so one unmanageable ID
        /// rejects the entire batch with 403 and nothing is saved.
        /// </summary>
        [Route("Subscribers/SaveDatesMulti")]
        [HttpPost]
        public IActionResult SaveDatesMulti(string IDs)
        {
            var array = subscribersManager.IDsToList(IDs);
            if (!CanManageAbonents(array)) return StatusCode(403);
            foreach (var id in array)
            {
                // The dates are reset for each ID, so a field absent from the form reaches
                // SaveDates as null rather than a value left over from the previous ID.
                DateTime? connectDate = null,
                    disconnectDate = null,
                    contractDate = null;

                // Only keys present in the form are parsed. Every ID reads the same form values,
                // so an unparsable date makes DateTime.Parse throw on the first iteration, before
                // any SaveDates call.
                if (Request.Form.ContainsKey("connectdate"))
                {
                    connectDate = DateTime.Parse(Request.Form["connectdate"]);

                    // One log line is written per ID per posted field, so 3 IDs with 2 posted
                    // dates give 6 entries.
                    LogHelper.WriteStatus(User, this, $"Abonent (id: {id}) 'connectdate' was updating.");
                }

                if (Request.Form.ContainsKey("disconnectdate"))
                {
                    disconnectDate = DateTime.Parse(Request.Form["disconnectdate"]);

                    LogHelper.WriteStatus(User, this, $"Abonent (id: {id}) 'disconnectdate' was updating.");
                }

                if (Request.Form.ContainsKey("contractdate"))
                {
                    contractDate = DateTime.Parse(Request.Form["contractdate"]);

                    LogHelper.WriteStatus(User, this, $"Abonent (id: {id}) 'contractdate' was updating.");
                }

                // The birthday argument is always null here, so the bulk path never carries a
                // birthday value.
                subscribersManager.SaveDates(id, 
                    connectDate, 
                    disconnectDate, 
                    contractDate,
                    null);
            }

            return Json(new { success = true });
        }

        /// <summary>
        /// Single-subscriber version of SaveDatesMulti; it also reads a "birthday" field and passes
        /// it as the fifth argument to SaveDates.
        /// </summary>
        [Route("Subscribers/SaveDates/{ID:int}")]
        [HttpPost]
        public IActionResult SaveDates(int ID)
        {
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            DateTime? connectDate = null,
                disconnectDate = null,
                contractDate = null,
                birthday = null;

            if (Request.Form.ContainsKey("connectdate"))
            {
                connectDate = DateTime.Parse(Request.Form["connectdate"]);

                LogHelper.WriteStatus(User, this, $"Abonent (id: {ID}) 'connectdate' was updating.");
            }

            if (Request.Form.ContainsKey("disconnectdate"))
            {
                disconnectDate = DateTime.Parse(Request.Form["disconnectdate"]);

                LogHelper.WriteStatus(User, this, $"Abonent (id: {ID}) 'disconnectdate' was updating.");
            }

            if (Request.Form.ContainsKey("contractdate"))
            {
                contractDate = DateTime.Parse(Request.Form["contractdate"]);

                LogHelper.WriteStatus(User, this, $"Abonent (id: {ID}) 'contractdate' was updating.");
            }

            if (Request.Form.ContainsKey("birthday"))
            {
                birthday = DateTime.Parse(Request.Form["birthday"]);

                LogHelper.WriteStatus(User, this, $"Abonent (id: {ID}) 'birthday' was updating.");
            }

            subscribersManager.SaveDates(ID, connectDate, disconnectDate, contractDate, birthday);

            return Json(new { success = true });
        }

        #endregion

        #region Abonent Services/Allocations/PBXs

        /// <summary>
        /// Renders the services table for one subscriber, with the subscriber's directory numbers
        /// from GetDNs supplied through ViewBag.DNIS so the view can show them next to each
        /// service.
        /// </summary>
        [Route("Subscribers/Services/{ID:int}")]
        [HttpGet]
        public IActionResult GetServices(int ID)
        {
            ViewBag.DNIS = subscribersManager.GetDNs(ID);

            return PartialView("~/Views/Subscribers/Tables/AbonentServicesTable.cshtml", subscribersManager.GetServices(ID));
        }

        /// <summary>
        /// Stores the active-only flag on the shared manager through ServicesSetActiveOnlyProperty.
        /// No subscriber ID is involved, and the response is always success.
        /// </summary>
        [Route("Subscribers/SetActiveOnly")]
        [HttpPost]
        public IActionResult SetActiveOnly(bool Value)
        {
            subscribersManager.ServicesSetActiveOnlyProperty(Value);

            return Json(new { success = true });
        }

        #endregion

        #region DamagedDNs

        /// <summary>
        /// Builds the damages table. The directory-number list comes from a new
        /// CustomerServicesBundlesManager, and the PBX list comes from the node currently held in
        /// the session.
        /// </summary>
        [Route("Subscribers/Damages/{ID:int}")]
        [HttpGet]
        public IActionResult GetDamages(int ID)
        {
            ViewBag.DNs = new CustomerServicesBundlesManager().GetDNs(ID);
            ViewBag.PBXs = subscribersManager.GetPBXs(HttpContext.Session.GetInt(NODE_ID_KEY));

            return PartialView("~/Views/Subscribers/Tables/DamagesTable.cshtml", subscribersManager.GetDamages(ID));
        }

        #endregion

        #region MergedAbonentBills

        /// <summary>
        /// Renders the bill table partial with the model returned by GetBill for this ID.
        /// </summary>
        [Route("Subscribers/Bill/{ID:int}")]
        [HttpGet]
        public IActionResult GetBill(int ID)
        {
            return PartialView("~/Views/Subscribers/Tables/BillTable.cshtml", subscribersManager.GetBill(ID));
        }

        #endregion

        #region Damages

        /// <summary>
        /// Creates or edits a damage depending on the route ID: POST Subscribers/AddDamages/0
        /// creates a new record, and Subscribers/AddDamages/17 edits damage 17. From, To and DNID
        /// are parsed before the branch, so a malformed value throws before either manager call.
        /// </summary>
        [Route("Subscribers/AddDamages/{ID:int}")]
        [HttpPost]
        public IActionResult AddDamages(int ID)
        {
            var from = DateTime.Parse(Request.Form["From"]);
            var to = DateTime.Parse(Request.Form["To"]);
            var dnId = int.Parse(Request.Form["DNID"]);
            // The cast converts the form's StringValues into the plain string the manager methods
            // take.
            var description = (string)Request.Form["Description"];

            bool success = false;
            if (ID == 0)
            {
                success = subscribersManager.AddDamage(dnId, from, to, description);
                if (success)
                    LogHelper.WriteStatus(User, this, $"Added new damage.");
            }
            else
            {
                success = subscribersManager.EditDamage(ID, dnId, from, to, description);
                if (success)
                    LogHelper.WriteStatus(User, this, $"Damage (id: {ID}) was editing.");
            }

            // The manager's boolean is returned as is; the log entry above is written only when it
            // is true.
            return Json(new { success });
        }

        /// <summary>
        /// Deletes one damage by its ID; the log entry is written only when the manager reports
        /// success.
        /// </summary>
        [Route("Subscribers/DeleteDamages/{ID:int}")]
        [HttpPost]
        public IActionResult DeleteDamages(int ID)
        {
            var success = subscribersManager.DeleteDamage(ID);
            if (success)
                LogHelper.WriteStatus(User, this, $"Damage (id: {ID}) was removing.");

            return Json(new { success });
        }

        /// <summary>
        /// Returns one damage as flat lowercase JSON fields for the edit dialog, or success false
        /// when GetDamage yields null.
        /// </summary>
        [Route("Subscribers/GetDamage/{ID:int}")]
        [HttpPost]
        public IActionResult GetDamage(int ID)
        {
            var resUserDN = subscribersManager.GetDamage(ID);

            if (resUserDN != null)
            {
                return Json(new 
                {
                    success = true,
                    dnid = resUserDN.DNID,
                    fromdate = resUserDN.FromDate,
                    todate = resUserDN.ToDate,
                    description = resUserDN.Description,
                    id = resUserDN.ID
                });
            }
            else
            {
                return Json(new { success = false });
            }
        }

        #endregion

        #region LinkedAbonents

        /// <summary>
        /// The LicenseOverflow service filter runs before this action. The action copies the
        /// subscriber as of the posted date, optionally transferring the balance. It returns the
        /// new ID together with the session node so the client can open the copy.
        /// </summary>
        [ServiceFilter(typeof(LicenseOverflow))]
        [Route("Subscribers/CreateLinked/{ID:int}")]
        [HttpPost]
        public IActionResult CreateLinked(int ID, bool TransferBalance)
        {
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            var date = DateTime.Parse(Request.Form["date"]);
            var id = subscribersManager.CreateCopy(ID, date, TransferBalance);

            LogHelper.WriteStatus(User, this, $"Created a linked copy for subscriber (id: {ID}) with id={id}.");

            return Json(new 
            {
                success = true,
                id = id,
                NodeId = HttpContext.Session.GetInt(NODE_ID_KEY)
            });
        }

        #endregion

        #region Abonent Files

        /// <summary>
        /// Adds a file type by name. The manager call returns nothing here, so the log entry and
        /// the success response are unconditional.
        /// </summary>
        [Route("Subscribers/AddFileType")]
        [HttpPost]
        public IActionResult AddFileType(string Type)
        {
            subscribersManager.AddFileType(Type);
            LogHelper.WriteStatus(User, this, $"Added new file type - '{Type}'");

            return Json(new { success = true });
        }

        /// <summary>
        /// Lists file types for the client; it passes true to GetFileTypes, whereas GetDocuments
        /// passes false.
        /// </summary>
        [Route("Subscribers/GetFileTypes")]
        [HttpPost]
        public IActionResult GetFileTypes()
        {
            return Json(new
            {
                success = true,
                data = subscribersManager.GetFileTypes(true)
            });
        }

        [Route("Subscribers/DeleteFileType/{ID:int}")]
        [HttpPost]
        public IActionResult DeleteFileType(int ID)
        {
            var success = subscribersManager.DeleteFileType(ID);
            if (success)
                LogHelper.WriteStatus(User, this, $"File type (id: {ID}) was removing.");

            return Json(new { success });
        }

        [Route("Subscribers/RenameFileType/{ID:int}")]
        [HttpPost]
        public IActionResult RenameFileType(int ID, string Name)
        {
            var success = subscribersManager.RenameFileType(ID, Name);
            if (success)
                LogHelper.WriteStatus(User, this, $"File type (id: {ID}) was renaming.");

            return Json(new { success });
        }

        /// <summary>
        /// Renders a subscriber's documents table, with the file-type list supplied through
        /// ViewBag.Types for the view.
        /// </summary>
        [Route("Subscribers/GetDocuments/{ID:int}")]
        [HttpGet]
        public IActionResult GetDocuments(int ID)
        {
            ViewBag.Types = subscribersManager.GetFileTypes(false);

            return PartialView("~/Views/Subscribers/Tables/SubscriberDocsTable.cshtml", subscribersManager.GetDocuments(ID));
        }

        /// <summary>
        /// Asks the manager to write the stored document to a file and return its path. The bytes
        /// are read into memory and the file is then deleted, so each download works from its own
        /// copy. The record's Name becomes the download file name.
        /// </summary>
        [Route("Subscribers/GetFile/{ID:int}")]
        [HttpGet]
        public FileResult DownloadFile(int ID)
        {
            var document = subscribersManager.GetDocument(ID);

            var path = subscribersManager.DownloadDocument(ID, document.Name);
            var file = System.IO.File.ReadAllBytes(path);

            if (System.IO.File.Exists(path))
            {
                System.IO.File.Delete(path);
            }

            return File(file, "application/octet-stream", document.Name);
        }

        /// <summary>
        /// Saves the first uploaded file to disk and registers it for the subscriber through
        /// UploadDocumentOnly. Any exception, including Files[0] on a request with no file, is
        /// turned into success false plus the exception message.
        /// </summary>
        [Route("Subscribers/UploadDocument/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> UploadDocument(int ID)
        {
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            string FilePath = string.Empty;
            try
            {
                var file = Request.Form.Files[0];
                // A new GUID-named directory ("N" format, 32 hex digits) keeps two uploads with
                // the same file name apart. Path.GetFileName strips any directory part from the
                // client-supplied name.
                FilePath = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName, Path.GetFileName(file.FileName));
                // The using block closes the stream before the manager reads the path, so the
                // whole upload has been written to disk by then.
                using (var stream = new FileStream(FilePath, FileMode.Create))
                {
                    await file.CopyToAsync(stream);
                }
                var id = subscribersManager.UploadDocumentOnly(ID, FilePath);
                LogHelper.WriteStatus(User, this, $"Uploaded a new document (id: {id})");
            }
            catch (Exception ex)
            {
                return Json(new { success = false, message = ex.Message });
            }

            return Json(new { success = true });
        }

        [Route("Subscribers/DeleteDocument/{ID:int}")]
        [HttpPost]
        public IActionResult DeleteDocument(int ID)
        {
            // Deletes one document by its ID; the log entry is written only on success.
            var success = subscribersManager.DeleteDocument(ID);
            if (success)
                LogHelper.WriteStatus(User, this, $"Document (id: {ID}) was deleted.");

            return Json(new { success });
        }

        /// <summary>
        /// Uploads a file together with its metadata. Date, Number, Attributes, Description, Access
        /// and Type come from the form. bool.Parse accepts only "true" or "false", ignoring case,
        /// and int.Parse needs a numeric Type. A bad value throws into the catch and is reported as
        /// success false with its message.
        /// </summary>
        [Route("Subscribers/UploadDocumentWithSettings/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> UploadDocumentWithSettings(int ID)
        {
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            try
            {
                var file = Request.Form.Files[0];
                // Same temp-directory scheme as UploadDocument, written in separate steps so
                // TempDir can be reused.
                string TempDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(TempDir);
                string FilePath = Path.Combine(TempDir, Path.GetFileName(file.FileName));
                using (var stream = new FileStream(FilePath, FileMode.Create))
                {
                    await file.CopyToAsync(stream);
                }

                // Name is taken from the temp path, which ends with the sanitised client file
                // name.
                var item = new AbonentDocument
                {
                    AbonentID = ID,
                    CreateDate = DateTime.Parse(Request.Form["Date"]),
                    Number = Request.Form["Number"].ToString(),
                    Attributes = Request.Form["Attributes"].ToString(),
                    Description = Request.Form["Description"].ToString(),
                    VisibleToAbonent = bool.Parse(Request.Form["Access"]),
                    Name = Path.GetFileName(FilePath),
                    DocumentType = int.Parse(Request.Form["Type"])
                };
                var id = subscribersManager.UploadDocumentWithSettings(FilePath, item);
                LogHelper.WriteStatus(User, this, $"Uploaded a new document (id: {id})");
            }
            catch (Exception ex)
            {
                return Json(new { success = false, message = ex.Message });
            }

            return Json(new { success = true });
        }

        /// <summary>
        /// Overwrites the content of document ID with the uploaded file through ReplaceDocument,
        /// using the same temporary copy as the other uploads.
        /// </summary>
        [Route("Subscribers/ReplaceDocument/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> ReplaceDocument(int ID)
        {
            string FilePath = string.Empty;
            try
            {
                var file = Request.Form.Files[0];
                FilePath = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName, Path.GetFileName(file.FileName));
                using (var stream = new FileStream(FilePath, FileMode.Create))
                {
                    await file.CopyToAsync(stream);
                }
                subscribersManager.ReplaceDocument(ID, FilePath);
                LogHelper.WriteStatus(User, this, $"Document (id: {ID}) was changed.");
            }
            catch (Exception ex)
            {
                return Json(new { success = false, message = ex.Message });
            }

            return Json(new { success = true });
        }

        /// <summary>
        /// Returns the whole document record from GetDocument as the data field.
        /// </summary>
        [Route("Subscribers/GetDocumentInfo/{ID:int}")]
        [HttpPost]
        public IActionResult GetDocumentInfo(int ID)
        {
            return Json(new
            {
                success = true,
                data = subscribersManager.GetDocument(ID)
            });
        }

        /// <summary>
        /// Updates a document's metadata and optionally its file. The route carries both the
        /// owner's ID, used for the permission check, and the document ID.
        /// </summary>
        [Route("Subscribers/UpdateDocumentWithSettings/{AbonentID:int}/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> UpdateDocumentWithSettings(int AbonentID, int ID)
        {
            if (!CanManageAbonents(new[] { AbonentID })) return StatusCode(403);
            try
            {
                var item = new AbonentDocument
                {
                    ID = ID,
                    AbonentID = AbonentID,
                    CreateDate = DateTime.Parse(Request.Form["Date"]),
                    Number = Request.Form["Number"].ToString(),
                    Attributes = Request.Form["Attributes"].ToString(),
                    Description = Request.Form["Description"].ToString(),
                    VisibleToAbonent = bool.Parse(Request.Form["Access"]),
                    DocumentType = int.Parse(Request.Form["Type"])
                };

                // The file overload is used only when a file was posted; otherwise the
                // metadata-only overload leaves the stored file as it is. The log entry uses the
                // ID returned by whichever overload ran.
                int id = 0;

                if (Request.Form.Files.Count > 0)
                {
                    var file = Request.Form.Files[0];
                    var FilePath = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName, Path.GetFileName(file.FileName));
                    using (var stream = new FileStream(FilePath, FileMode.Create))
                    {
                        await file.CopyToAsync(stream);
                    }
                    id = subscribersManager.UpdateDocumentWithSettings(FilePath, item);
                }
                else
                {
                    id = subscribersManager.UpdateDocumentWithSettings(item);
                }

                LogHelper.WriteStatus(User, this, $"Document (id: {id}) was edited.");
            }
            catch (Exception ex)
            {
                return Json(new
                {
                    success = false,
                    message = ex.Message
                });
            }

            return Json(new { success = true });
        }

        #endregion

        #region Charge Services
        /// <summary>
        /// The localized column captions must be assigned to the manager before
        /// LoadServicesForCharge runs, because they are set on the shared instance rather than
        /// passed to that call.
        /// </summary>
        [Route("Subscribers/LoadServicesForCharge")]
        [HttpPost]
        public IActionResult LoadServicesForCharge()
        {
            subscribersManager.CodeColumnLocale = Resource.Code;
            subscribersManager.FixedRateColumnLocale = Resource.ProviderRatesTabRate;
            subscribersManager.CostColumnLocale = Resource.Cost;
            subscribersManager.FixedRateLocale = Resource.FixedCost;
            return Json(new { success = true, data = subscribersManager.LoadServicesForCharge() });
        }

        /// <summary>
        /// Charges a service to a subscriber. Amount and the IDs come from the route, and the
        /// From/To flags and Description come from binding. The period dates come from the "fromdt"
        /// and "todt" form fields, and DateTime.Parse throws if either is missing or malformed.
        /// </summary>
        [Route("Subscribers/AssignService/{AbonentID:int}/{ServiceID:int}/{DNID:int}/{Amount:decimal}")]
        [HttpPost]
        public IActionResult AssignService(int AbonentID, int ServiceID, int DNID, decimal Amount,
            bool From, bool To, string Description)
        {
            if (!CanManageAbonents(new[] { AbonentID })) return StatusCode(403);
            // A missing description is sent to ChargeSvc as an empty string rather than null.
            Description = Description ?? "";
            var datefrom = DateTime.Parse(Request.Form["fromdt"]);
            var dateTo = DateTime.Parse(Request.Form["todt"]);
            var success = subscribersManager.ChargeSvc(AbonentID, ServiceID, DNID, Amount, From, To, Description,
                datefrom, dateTo);

            if (success)
                LogHelper.WriteStatus(User, this, $"The Service (id: {ServiceID}) was charged to the abonent (id: {AbonentID}).");

            return Json(new { success });
        }

        #endregion

        /// <summary>
        /// Returns a subscriber's extensions and IP addresses together in one response.
        /// </summary>
        [Route("Subscribers/GetExIp/{ID:int}")]
        [HttpPost]
        public IActionResult GetExIp(int ID)
        {
            return Json(new
            {
                success = true,
                extensions = subscribersManager.GetExtensions(ID),
                ips = subscribersManager.GetIPs(ID)
            });
        }

        /// <summary>
        /// Returns the value of GetAux for this subscriber ID.
        /// </summary>
        [Route("Subscribers/GetAux/{ID:int}")]
        [HttpPost]
        public IActionResult GetAux(int ID)
        {
            return Json(new
            {
                success = true,
                value = subscribersManager.GetAux(ID)
            });
        }

        /// <summary>
        /// Returns the subscriber's contacts from GetContacts.
        /// </summary>
        [Route("Subscribers/GetContacts/{ID:int}")]
        [HttpPost]
        public IActionResult GetContacts(int ID)
        {
            return Json(new
            {
                success = true,
                value = subscribersManager.GetContacts(ID)
            });
        }

        /// <summary>
        /// Returns the subscriber record from GetAbonent.
        /// </summary>
        [Route("Subscribers/GetAbonent/{ID:int}")]
        [HttpPost]
        public IActionResult GetAbonent(int ID)
        {
            return Json(new
            {
                success = true,
                value = subscribersManager.GetAbonent(ID)
            });
        }

        /// <summary>
        /// Persists the multiselect state in the MULTISELECT_KEY cookie as "checked" when on and as
        /// an empty string when off.
        /// </summary>
        [Route("Subscribers/SetMultiselect")]
        [HttpPost]
        public IActionResult SetMultiselect(bool state)
        {
            subscribersManager.WriteCookie(Response, MULTISELECT_KEY, state ? "checked" : "");

            return Json(new { success = true });
        }
    }
}
