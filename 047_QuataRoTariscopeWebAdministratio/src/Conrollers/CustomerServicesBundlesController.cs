/*
 * Handles the web pages for service bundles: charging and deactivating bundles for a subscriber,
 * listing, sorting, adding, editing and deleting bundles, editing the services inside a bundle,
 * and exporting the bundle list to a downloadable file. Each action hands the work to the injected
 * CustomerServicesBundlesManager, writes a status line through LogHelper for changes, and returns
 * a view, a partial view, JSON or a redirect. A bundle that is still being created (BundleID 0)
 * keeps its services in session under SERVICES_IN_BUNDLE_KEY: GET Add resets the list, the service
 * actions change it, and POST Add passes it to the manager. Export writes a temp file and records
 * its path in session, and DownloadExport serves and deletes a file only when its path matches
 * that record.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    public class CustomerServicesBundlesController : BaseManagementController
    {

        /// <summary>
        /// Session key for the list of services gathered for a bundle that has not been saved yet.
        /// </summary>
        private const string SERVICES_IN_BUNDLE_KEY = "isaddnewbundle";


        /// <summary>
        /// Set by ManagerExportResult while Save runs; if the export manager never raises
        /// ExportResult, Export reports false.
        /// </summary>
        private bool ExportSuccess = false;
        /// <summary>
        /// Session key for the path of the last exported file; DownloadExport compares the
        /// requested path against it.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeCustomerServicesBundlesExportFile";

        private readonly CustomerServicesBundlesManager customerServicesBundlesManager;

        public CustomerServicesBundlesController(CustomerServicesBundlesManager customerServicesBundlesManager)
        {
            this.customerServicesBundlesManager = customerServicesBundlesManager;
        }

        [Route("Services/Bundles")]
        public IActionResult Index()
        {
            return View();
        }


        #region Charged Bundles


        [Route("Services/Bundles/Get/{AbonentID:int}")]
        [HttpGet]
        public IActionResult Get(int AbonentID)
        {
            // Renders the bundles charged to the given subscriber as a partial table.
            return PartialView("ChargedBundlesTable", customerServicesBundlesManager.GetForAbonent(AbonentID));
        }

        [Route("Services/Bundles/GetDNs/{AbonentID:int}")]
        [HttpPost]
        public IActionResult GetDNs(int AbonentID)
        {
            return Json(new
            {
                success = true,
                DNs = customerServicesBundlesManager.GetDNs(AbonentID)
            });
        }

        [Route("Services/Bundles/ChargeBundle/{AbonentID:int}/{BundleID:int}/{DNID:int}")]
        [HttpPost]
        public IActionResult ChargeBundle(int AbonentID, int BundleID, int DNID, string Description)
        {
            customerServicesBundlesManager.ChargeBundle(AbonentID, BundleID, DNID, Description);
            LogHelper.WriteStatus(User, this, "Charged bundle (id: " + BundleID.ToString() + ") to subscriber (id: " + AbonentID.ToString() + ").");
            return Json(new { success = true });
        }

        [Route("Services/Bundles/ChargeBundlePlus/{AbonentID:int}/{BundleID:int}/{DNID:int}")]
        [HttpPost]
        public IActionResult ChargeBundlePlus(int AbonentID, int BundleID, int DNID, string Description, bool From, bool To)
        {
            // The period bounds come from raw form fields rather than bound parameters; a missing
            // or unparsable value makes Parse throw, so nothing is charged and no status is
            // logged.
            DateTime dtFrom = DateTime.Parse(Request.Form["dtfrom"]);
            DateTime dtTo = DateTime.Parse(Request.Form["dtto"]);
            customerServicesBundlesManager.ChargeBundlePlus(AbonentID, BundleID, DNID, Description, From, To, dtFrom, dtTo);
            LogHelper.WriteStatus(User, this, "Charged bundle (id: " + BundleID.ToString() + ") to subscriber (id: " + AbonentID.ToString() + ").");
            return Json(new { success = true });
        }

        [Route("Services/Bundles/DeactivateBundle/{AbonentID:int}/{BundleID:int}")]
        [HttpPost]
        public IActionResult DeactivateBundle(int AbonentID, int BundleID)
        {
            customerServicesBundlesManager.DeactivateBundle(AbonentID, BundleID);
            LogHelper.WriteStatus(User, this, "Bundle (id: " + BundleID.ToString() + ") was deactivated for subscriber (id: " + AbonentID.ToString() + ").");
            return Json(new { success = true });
        }

        #endregion


        #region Bundles


        [Route("Services/Bundles/Search")]
        [HttpGet]
        public IActionResult Search(string s)
        {
            // ReadCookies must run before SortColumnName and IsAsc are read, so the view sees the
            // sort stored in the request cookies.
            customerServicesBundlesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = customerServicesBundlesManager.SortColumnName;
            ViewBag.SortDir = customerServicesBundlesManager.IsAsc;

            return PartialView("BundlesTable", customerServicesBundlesManager.Sort(customerServicesBundlesManager.Load(s)));
        }


        [Route("Services/Bundles/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Loads the current sort state from cookies first, so SetSort starts from it before
            // writing the new state to the response.
            customerServicesBundlesManager.ReadCookies(Request, Response);
            customerServicesBundlesManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        [Route("Services/Bundles/Delete/{id:int}")]
        [HttpPost]
        public IActionResult Delete(int id)
        {
            // Only a successful delete is logged; the manager's result is returned to the client
            // as the success flag.
            bool res = customerServicesBundlesManager.DeleteBundle(id);
            if (res)
            {
                LogHelper.WriteStatus(User, this, "Bundle (id: " + id.ToString() + ") was removed.");
            }
            return Json(new { success = res });
        }

        [Route("Services/Bundles/Add")]
        [HttpGet]
        public IActionResult Add()
        {
            ViewBag.Services = customerServicesBundlesManager.GetCustomerService();
            // Starts the pending service list empty, so services from an earlier unfinished add do
            // not carry over into the new bundle.
            HttpContext.Session.Set(SERVICES_IN_BUNDLE_KEY, new List<QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel>());
            return View("EditBundle", customerServicesBundlesManager.GetEmptyBundle());
        }

        [Route("Services/Bundles/Add")]
        [HttpPost]
        public IActionResult Add(QuataRo.Tariscope.DAL.Bundle model)
        {
            // The services collected in session through SendService with BundleID 0 are saved
            // together with the new bundle.
            customerServicesBundlesManager.AddBundle(model, HttpContext.Session.Get<List<QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel>>(SERVICES_IN_BUNDLE_KEY));
            LogHelper.WriteStatus(User, this, "Added new bundle - '" + model.Name + "'.");
            return RedirectToAction("Index", "CustomerServicesBundles");
        }

        [Route("Services/Bundles/Edit/{BundleID:int}")]
        [HttpGet]
        public IActionResult Edit(int BundleID)
        {
            ViewBag.Services = customerServicesBundlesManager.GetCustomerService();
            return View("EditBundle", customerServicesBundlesManager.GetBundle(BundleID));
        }

        /// <summary>
        /// Catch-all route, so any path under Edit reaches this handler; the bundle is bound from
        /// the posted form.
        /// </summary>
        [Route("Services/Bundles/Edit/{*url}")]
        [HttpPost]
        public IActionResult Edit(QuataRo.Tariscope.DAL.Bundle model)
        {
            customerServicesBundlesManager.UpdateBundle(model);
            LogHelper.WriteStatus(User, this, "Bundle (id: " + model.ID.ToString() + " was edited.");
            return RedirectToAction("Index", "CustomerServicesBundles");
        }

        #endregion


        #region Services in Bundle

        [Route("Services/Bundles/GetSvcInBundle/{BundleID:int}")]
        [HttpGet]
        public IActionResult GetServicesInBundle(int BundleID)
        {
            // BundleID 0 means the bundle is unsaved, so its services come from the session list
            // instead of the manager.
            return PartialView("ServicesInBundleTable", BundleID == 0 ? HttpContext.Session.Get<List<QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel>>(SERVICES_IN_BUNDLE_KEY) : customerServicesBundlesManager.GetServicesInBundle(BundleID));
        }
        [Route("Services/Bundles/GetSvc/{BundleID:int}/{ServiceID:int}")]
        [HttpPost]
        public IActionResult GetService(int BundleID, int ServiceID)
        {
            // For an unsaved bundle the service is looked up by ID in the session list;
            // FirstOrDefault returns null when no entry matches.
            return Json(new
            {
                success = true,
                service = BundleID != 0 ? customerServicesBundlesManager.GetServiceInBundle(BundleID, ServiceID) : HttpContext.Session.Get<List<QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel>>(SERVICES_IN_BUNDLE_KEY).FirstOrDefault(x => x.ID == ServiceID)
            });
        }
        [Route("Services/Bundles/SendSvc")]
        [HttpPost]
        public IActionResult SendService([FromForm] QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel model)
        {
            // Unsaved bundle: only the session list changes, and no status is logged.
            if (model.BundleID == 0)
            {
                var list = HttpContext.Session.Get<List<QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel>>(SERVICES_IN_BUNDLE_KEY);
                // ID 0 adds a new entry; any other ID removes the entry with that ID and appends
                // the processed copy, so the edited entry moves to the end, and an unmatched ID is
                // simply appended.
                if (model.ID == 0) list.Add(customerServicesBundlesManager.ProcessNew(model));
                else
                {
                    list.Remove(list.FirstOrDefault(x => x.ID == model.ID));
                    list.Add(customerServicesBundlesManager.ProcessNew(model));
                }
                // Stores the changed list back under the same key so the next request sees it.
                HttpContext.Session.Set(SERVICES_IN_BUNDLE_KEY, list);
            }
            else
            {
                // Saved bundle: ID 0 adds the service through the manager, any other ID updates
                // it, and each case is logged.
                if (model.ID == 0)
                {
                    customerServicesBundlesManager.AddService(model);
                    LogHelper.WriteStatus(User, this, "Added new service (id: " + model.ServiceID + ") into bundle (id: " + model.BundleID.ToString() + ").");
                }
                else
                {
                    customerServicesBundlesManager.UpdateService(model);
                    LogHelper.WriteStatus(User, this, "Service (id: " + model.ServiceID + ") for bundle (id: " + model.BundleID.ToString() + ") was edited.");
                }
            }
            return Json(new { success = true });
        }
        [Route("Services/Bundles/DeleteSvc/{BundleID:int}/{ServiceID:int}")]
        [HttpPost]
        public IActionResult DeleteService(int BundleID, int ServiceID)
        {
            // Same split as SendService: an unsaved bundle loses the entry from the session list,
            // a saved one goes through the manager and is logged.
            if (BundleID == 0)
            {
                var list = HttpContext.Session.Get<List<QuataRo.Tariscope.WebAdministration.Models.ServiceInBundleFullModel>>(SERVICES_IN_BUNDLE_KEY);
                list.Remove(list.FirstOrDefault(x => x.ID == ServiceID));
                HttpContext.Session.Set(SERVICES_IN_BUNDLE_KEY, list);
            }
            else
            {
                customerServicesBundlesManager.DeleteService(BundleID, ServiceID);
                LogHelper.WriteStatus(User, this, "Service (id: " + ServiceID + ") for bundle (id: " + BundleID.ToString() + ") was removed.");
            }
            return Json(new { success = true });
        }

        #endregion


        #region Export


        [Route("Services/Bundles/Export")]
        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Header texts must be localized before Save reads them from the manager.
                LocalizationForExport();

                // The manager itself is passed to Save as the data source, so ForExport has to be
                // filled first.
                customerServicesBundlesManager.ForExport = customerServicesBundlesManager.Load("");

                TariscopeExportFileManager tariscopeExportFileManager = new TariscopeExportFileManager();
                // Subscribing before Save lets ManagerExportResult set ExportSuccess from the
                // export outcome.
                tariscopeExportFileManager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                // Maps the requested type to a format; any unknown type, for example "xls", falls
                // through to Excel. Only csv changes the path, adding ".txt".
                switch (type)
                {
                    case "html":
                        customerServicesBundlesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        customerServicesBundlesManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        customerServicesBundlesManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        customerServicesBundlesManager.Format = ExportTo.Excel;
                        break;
                }

                await tariscopeExportFileManager.Save(customerServicesBundlesManager.Format, customerServicesBundlesManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, "Services export to " + type + ".");
                // Records the path in session so DownloadExport will serve this file and no other.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                // The success flag comes from the export event, not from the absence of an
                // exception; exceptions are returned as message and stack in the catch below.
                return Json(new { success = ExportSuccess, filePath = ExportFilePath });
            }
            catch (Exception ex)
            {
                return Json(new { success = false, errorText = ex.Message, errorStack = ex.StackTrace });
            }
        }


        [Route("Services/Bundles/DownloadExport")]
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // All three checks must pass: a non-blank path, inside the temp export folder, and
            // equal to the path recorded by Export.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The file is read into memory before it is deleted, so it can be served once and
                // removed from disk.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }

                // Date parts are written unpadded, so month 3, day 7, hour 9, minute 5 and second
                // 3 add "37953" after the year; the requested type becomes the extension.
                return File(fileBytes, "application/octet-stream", string.Format("Export_bundles_{0}{1}{2}{3}{4}{5}.{6}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            return null;
        }

        #endregion


        #region Private functions

        [NonAction]
        private static bool IsInExportFolder(string file)
        {
            // Takes the export folder to be the directory of a fresh temp file name from
            // TempPathManager.
            string folder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName("xlsx")));
            if (string.IsNullOrEmpty(folder))
            {
                return false;
            }
            // The trailing separator stops a sibling folder with the same prefix from matching,
            // e.g. root "/tmp/exp/" does not match "/tmp/export2/a"; GetFullPath resolves ".."
            // segments before the case-insensitive comparison.
            string root = Path.TrimEndingDirectorySeparator(folder) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(file).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Keeps the last reported outcome for Export to return.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Header slots 0 to 4 are filled in a fixed order; the manager's Headers must have at
            // least five entries.
            customerServicesBundlesManager.Headers[0] = Resource.Name;
            customerServicesBundlesManager.Headers[1] = Resource.Code;
            customerServicesBundlesManager.Headers[2] = Resource.Description;
            customerServicesBundlesManager.Headers[3] = Resource.BundlesServices;
            customerServicesBundlesManager.Headers[4] = Resource.ID;
        }

        #endregion
    }
}
