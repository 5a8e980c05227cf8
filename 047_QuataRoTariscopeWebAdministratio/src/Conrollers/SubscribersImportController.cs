/*
 * Runs a multi-step import of subscriber records from an uploaded file into one department, as a
 * series of JSON endpoints a page calls in turn. Index configures the injected manager with the
 * department, its node, the node's devices and the column headers, then renders the page. The
 * client uploads a file and lists its tables, previews one table with detected column matches,
 * sends the matches, key and device, starts the import and polls for progress. The actions share
 * no state of their own; each later call works on what earlier calls set on the manager.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Every action in this controller runs through the LicenseOverflowGlobal type filter.
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class SubscribersImportController : BaseManagementController
    {
        #region Consts

        /// <summary>
        /// Index writes the department id to session under this key; nothing in this class reads it
        /// back.
        /// </summary>
        private const string DEPARTMENT_ID_KEY = "DepartmentIDKey";

        #endregion

        #region Ctors & Dtors

        public SubscribersImportController(SubscribersImportManager subscribersImportManager)
        {
            this.subscribersImportManager = subscribersImportManager;
        }

        #endregion

        #region Index

        [HttpGet]
        [Route("Subscribers/Import/{DepartmentID:int}")]
        public IActionResult Index(int DepartmentID)
        {
            HttpContext.Session.SetInt(DEPARTMENT_ID_KEY, DepartmentID);

            ViewBag.DepartmentID = DepartmentID;
            // The node is looked up from the department, and that node id is then passed
            // explicitly to GetDevices to fill the device list for the view.
            ViewBag.NodeID = subscribersImportManager.GetNodeID(DepartmentID);

            // Department and node are also stored on the manager, because the later POST actions
            // take no department or node arguments.
            subscribersImportManager.DepartmentID = DepartmentID;
            subscribersImportManager.NodeID = ViewBag.NodeID;
            ViewBag.PBXs = subscribersImportManager.GetDevices(ViewBag.NodeID);

            // Headers are rewritten on every Index visit, so the manager gets fresh resource text
            // before the match list is built.
            Localization();
            subscribersImportManager.BuildMatchList();

            return View();
        }

        #endregion

        #region Methods

        [HttpPost]
        public async Task<IActionResult> LoadFile(string type, string table)
        {
            // The file type is set before the file is saved and read, so GetTablesName works with
            // the type chosen by the client.
            subscribersImportManager.SetFileType(type);

            // Only the first uploaded file of the form is used.
            IFormFile file = Request.Form.Files[0];

            if (file == null)
                return Json(new { status = false });

            string filePath = await SaveFileToTemp(file);
            List<string> sheetsName = subscribersImportManager.GetTablesName(filePath);

            // Status is true only when at least one table name was found; a file with three sheets
            // gives status true and all three names.
            return Json(new { status = sheetsName.Count > 0, tables = sheetsName });
        }

        [HttpPost]
        public IActionResult GetPreData(string table)
        {
            string[,] data = subscribersImportManager.PreloadFile(table);
            int[] matches = subscribersImportManager.TryDetectColumns();

            // The preview grid is serialized to a JSON string on its own; status is false when its
            // first cell is null, which the client can treat as an empty preview.
            return Json(new { status = data[0, 0] != null, data = Newtonsoft.Json.JsonConvert.SerializeObject(data), match = matches });
        }

        [HttpPost]
        public IActionResult SetMatch(string mathces)
        {
            // The raw match string is handed to the manager unchanged, and its boolean result
            // becomes the status.
            return Json(new { status = subscribersImportManager.SetMatches(mathces) });
        }

        [HttpPost]
        public IActionResult SaveKey(int id)
        {
            return Json(new { status = subscribersImportManager.SaveKey(id) });
        }

        [HttpPost]
        public IActionResult SaveDevice(int id)
        {
            // The device id is stored without any check, and the response is always true.
            subscribersImportManager.DeviceID = id;

            return Json(new { status = true });
        }

        [HttpPost]
        public IActionResult Start()
        {
            // The start is logged first; the response does not wait for the import, so the client
            // learns the outcome only by polling GetStatus.
            LogHelper.WriteStatus(this.User, this, $"Start import subscribers from file.");
            subscribersImportManager.Start();

            return Json(new { status = true });
        }

        [HttpPost]
        public IActionResult GetStatus()
        {
            // An import error is reported before any completion check, so it wins even if counts
            // have advanced.
            if (subscribersImportManager.ImportError)
                return Json(new { status = false, message = subscribersImportManager.ImportErrorMessage });

            // While running, progress and total are returned for the client to show; 40 of 100
            // processed gives progress 40, total 100, complete false.
            if (!subscribersImportManager.ImportComplete)
                return Json(new { status = true, message = Resource.Complete, 
                    complete = subscribersImportManager.ImportComplete, 
                    progress = subscribersImportManager.ImportProcessedCount, 
                    total = subscribersImportManager.ImportTotalCount });

            // Once complete, every poll logs the final counts and adds the numbers of subscribers,
            // extensions and aux records inserted.
            LogHelper.WriteStatus(this.User, this, $"Subscribers imported {subscribersImportManager.ImportProcessedCount}/{subscribersImportManager.ImportTotalCount}.");
            return Json(new { status = true, message = Resource.Complete,
                complete = subscribersImportManager.ImportComplete,
                progress = subscribersImportManager.ImportProcessedCount,
                total = subscribersImportManager.ImportTotalCount,
                subscribersinserted = subscribersImportManager.ImportAbonentsAdd,
                extensionsinserted = subscribersImportManager.ImportExtensionsAdd,
                auxinserted = subscribersImportManager.ImportAuxAdd
            });
        }


        /// <summary>
        /// Marked NonAction so it is not routable; returns the full path of the saved copy for
        /// GetTablesName.
        /// </summary>
        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            string temp = Path.GetTempPath() + "\\TariscopeWebAdmin\\";
            // GetFileName keeps only the name part of the client-supplied file name, dropping any
            // directory parts.
            string fileName = Path.GetFileName(file.FileName);

            if (!Directory.Exists(temp))
            {
                Directory.CreateDirectory(temp);
            }

            // FileMode.Create overwrites an earlier upload with the same file name.
            using (var fileStream = new FileStream(temp + "\\" + fileName, FileMode.Create))
            {
                await file.CopyToAsync(fileStream);
            }

            return temp + "\\" + fileName;
        }

        [NonAction]
        private void Localization()
        {
            subscribersImportManager.ColumnHeaders[0] = Resource.ExtensionsIP;
            subscribersImportManager.ColumnHeaders[1] = Resource.SubscriberTableFullExtensionDescription;
            subscribersImportManager.ColumnHeaders[2] = Resource.LastName;
            subscribersImportManager.ColumnHeaders[3] = Resource.FirstName;
            subscribersImportManager.ColumnHeaders[4] = Resource.SecondName;
            subscribersImportManager.ColumnHeaders[5] = Resource.SubscriberName;
            subscribersImportManager.ColumnHeaders[6] = Resource.Department;
            subscribersImportManager.ColumnHeaders[7] = Resource.JuridicalPerson;
            subscribersImportManager.ColumnHeaders[8] = Resource.RestrictionID;
            subscribersImportManager.ColumnHeaders[9] = Resource.TelephoneType;
            subscribersImportManager.ColumnHeaders[10] = Resource.EquipmentName;
            subscribersImportManager.ColumnHeaders[11] = Resource.Description;
            subscribersImportManager.ColumnHeaders[12] = Resource.Information;
            subscribersImportManager.ColumnHeaders[13] = Resource.FirmName;
            subscribersImportManager.ColumnHeaders[14] = Resource.FirmCode;
            subscribersImportManager.ColumnHeaders[15] = Resource.PersonalCode;
            subscribersImportManager.ColumnHeaders[16] = Resource.TaxCode;
            subscribersImportManager.ColumnHeaders[17] = Resource.BankName;
            subscribersImportManager.ColumnHeaders[18] = Resource.BankAccount;
            subscribersImportManager.ColumnHeaders[19] = Resource.BankCode;
            subscribersImportManager.ColumnHeaders[20] = Resource.SubscriberTableFullContract;
            subscribersImportManager.ColumnHeaders[21] = Resource.SubscriberTableFullContractDate;
            subscribersImportManager.ColumnHeaders[22] = Resource.PrivilegesСode;
            subscribersImportManager.ColumnHeaders[23] = Resource.ConnectDate;
            subscribersImportManager.ColumnHeaders[24] = Resource.DisconnectDate;
            subscribersImportManager.ColumnHeaders[25] = Resource.City;
            subscribersImportManager.ColumnHeaders[26] = Resource.Area;
            subscribersImportManager.ColumnHeaders[27] = Resource.Street;
            subscribersImportManager.ColumnHeaders[28] = Resource.House;
            subscribersImportManager.ColumnHeaders[29] = Resource.OfficeFlat;
            subscribersImportManager.ColumnHeaders[30] = Resource.ZipCode;
            subscribersImportManager.ColumnHeaders[31] = Resource.Email;
            subscribersImportManager.ColumnHeaders[32] = Resource.AuthCode;
            subscribersImportManager.ColumnHeaders[33] = Resource.InitialBalance;
            subscribersImportManager.ColumnHeaders[34] = Resource.RatePlan;
            subscribersImportManager.ColumnHeaders[35] = Resource.Password;
            subscribersImportManager.ColumnHeaders[36] = Resource.Credit;
            subscribersImportManager.ColumnHeaders[37] = Resource.AccountID;
        }

        #endregion

        /// <summary>
        /// The one manager instance injected into this controller, through which all actions share
        /// import state.
        /// </summary>
        private readonly SubscribersImportManager subscribersImportManager;
    }
}
