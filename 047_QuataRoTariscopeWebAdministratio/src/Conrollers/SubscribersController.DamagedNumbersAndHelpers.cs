/*
 * Handles the step after a damaged-number check and holds helper methods for the subscribers
 * controller. Check first inserts the damaged numbers for a PBX, answers with a 500 status if that
 * fails, and otherwise fills view data and redirects to the subscribers index for the node stored
 * in session. SaveFileToTemp writes an uploaded file into a fixed temporary subfolder and returns
 * the path. The remaining private helpers record the outcome of an export and replace the export
 * column headers with localized text.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Management;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Base;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
        [Route("Subscribers/Check")]
        [HttpPost]
        public async Task<IActionResult> Check(int pbxid, string description)
        {
            // An import failure is logged and reported to the user as an error, so the subscriber
            // list is reached only when the damaged numbers were inserted.
            try
            {
                // The PBX id and description from the posted form are passed on unchanged.
                brokenDNsImportManager.InsertBrokenDNs(pbxid, description);
            }
            catch (Exception ex) 
            {
                Logger.Error($"Error during import of damaged DNs. {ex}");
                // The client gets a plain message, while the full exception text goes only to the
                // log.
                return StatusCode(StatusCodes.Status500InternalServerError, "Error during import of damaged DNs.");
            }

            var nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);

            // The node id read from session is stored back under the same key, so the redirect
            // below and later requests use the same node.
            HttpContext.Session.SetInt(NODE_ID_KEY, nodeID);
            ViewBag.NodeID = nodeID;

            subscribersManager.ReadCookies(Request, Response);

            ViewBag.columnArray = subscribersManager.GetTableColumns();
            // This is true only when every column flag is true, and it is also true for an empty
            // column list.
            ViewBag.AllColumns = subscribersManager.GetTableColumns().All(x => x);

            ViewBag.Restrict = await licenseService.IsRestrict();
            ViewBag.MultiSelect = subscribersManager.ReadCookie(Request, Response, MULTISELECT_KEY, "");
            PBXnodes pbxNodes = new PBXnodes();
            List<PBXnodes> pbxNodeLst = new List<PBXnodes>();

            pbxNodeLst = pbxNodes.GetPBXNodeList();

            ViewBag.PBXNodes = pbxNodeLst;

            var plans = subscribersManager.GetRatePlans();
            // The rate plan keyed 1 is removed from the dictionary before it is handed to the
            // view.
            if (plans.ContainsKey(1)) plans.Remove(1);
            ViewBag.Plans = plans;

            // The node id goes into the route values, so Index is opened for the same node.
            return RedirectToAction("Index", new { nodeID = nodeID });
        }

        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            var tempPath = Path.GetTempPath();
            // The folder is under the system temp path and is created on first use.
            var folder = tempPath + "\\TariscopeWebAdmin\\";
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }

            // Only the final segment of the uploaded name is kept. A later upload with the same
            // name replaces the file, because FileMode.Create overwrites.
            var savePath = folder + "\\" + Path.GetFileName(file.FileName);
            using (var fileStream = new FileStream(savePath, FileMode.Create))
            {
                await file.CopyToAsync(fileStream);
            }

            return savePath;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e) {
            // This keeps only the success flag of the latest export result event for the
            // controller to read.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Headers are set by position, so indexes 0 to 18 must match the export column order,
            // and ColumnHeaders needs at least 19 entries.
            subscribersManager.ColumnHeaders[0] = Resource.FirstName;
            subscribersManager.ColumnHeaders[1] = Resource.ExtensionIP;
            subscribersManager.ColumnHeaders[2] = Resource.RatePlan;
            subscribersManager.ColumnHeaders[3] = Resource.Description;
            subscribersManager.ColumnHeaders[4] = Resource.Information;
            subscribersManager.ColumnHeaders[5] = Resource.ConnectDate;
            subscribersManager.ColumnHeaders[6] = Resource.DisconnectDate;
            subscribersManager.ColumnHeaders[7] = Resource.SubscriberType;
            subscribersManager.ColumnHeaders[8] = Resource.PersonalCode;
            subscribersManager.ColumnHeaders[9] = Resource.TaxCode;
            subscribersManager.ColumnHeaders[10] = Resource.Credit;
            subscribersManager.ColumnHeaders[11] = Resource.Debit;
            subscribersManager.ColumnHeaders[12] = Resource.FirmCode;
            subscribersManager.ColumnHeaders[13] = Resource.SubscriberTableFullContract;
            subscribersManager.ColumnHeaders[14] = Resource.SubscriberTableFullContractDate;
            subscribersManager.ColumnHeaders[15] = Resource.RestrictionStatus;
            subscribersManager.ColumnHeaders[16] = Resource.AccountID;
            subscribersManager.ColumnHeaders[17] = Resource.ID;
            subscribersManager.ColumnHeaders[18] = Resource.Department;
        }
    }
}
