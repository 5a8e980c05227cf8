/*
 * MVC controller for one provider's IP network entries. It serves the page, a searchable and
 * sortable table partial, admin add, edit and delete, a JSON fetch of one entry, and export to a
 * file. Sort state comes from cookies through the manager before the table is sorted. Export
 * writes a temp file, saves its path in a static dictionary and returns that path. DownloadExport
 * serves only paths found in that dictionary and removes each one as it serves it, so each file
 * can be downloaded once.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Net.Mime;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public class IPNetworksController : BaseManagementController
    {
        private readonly IPNetworkManager iPNetworkManager;
        private readonly ProvidersManager providersManager;
        /// <summary>
        /// Set by ManagerExportResult when the exporter raises ExportResult during Save. It keeps
        /// its default of false if that event is not raised.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Static, so it is shared by all requests and controller instances, and concurrent because
        /// requests can run in parallel. Keys are temp paths issued by Export. The bool value is
        /// never read.
        /// </summary>
        private static readonly ConcurrentDictionary<string, bool> issuedExportFiles = new ConcurrentDictionary<string, bool>();

        public IPNetworksController(IPNetworkManager iPNetworkManager, ProvidersManager providersManager)
        {
            this.iPNetworkManager = iPNetworkManager;
            this.providersManager = providersManager;
        }

        [Route("ProvidesAndRates/IPNetworks/{ID:int}")]
        [HttpGet]
        public IActionResult Index(int ID)
        {
            ViewBag.ID = ID;
            // The header text is the provider name, a comma, then the direction text chosen by
            // IsOutgoing.
            ViewBag.ProviderName = providersManager.GetProviderName(ID) + ", " + (providersManager.IsOutgoing(ID) ? Resources.Resource.OutgoingDirection : Resources.Resource.IncomingDirection);
            ViewBag.RateList = iPNetworkManager.GetRateList(ID);
            ViewBag.CategoryList = iPNetworkManager.GetCategoryList();
            return View();
        }

        [Route("ProvidesAndRates/IPNetworks/Search/{ID:int}")]
        [HttpGet]
        public IActionResult Search(int ID, string Search)
        {
            // Must run before SortColumnName, IsAsc and Sort are used, so they reflect the sort
            // stored in cookies.
            iPNetworkManager.ReadCookies(Request, Response);

            ViewBag.SortColName = iPNetworkManager.SortColumnName;
            ViewBag.SortDir = iPNetworkManager.IsAsc;
            ViewBag.RateList = iPNetworkManager.GetRateList(ID);
            ViewBag.CategoryList = iPNetworkManager.GetCategoryList();
            // The rows for the provider are loaded, filtered by the search text, then sorted.
            return PartialView("IPNetworksTable", iPNetworkManager.Sort(iPNetworkManager.Search(iPNetworkManager.Load(ID), Search)));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Loads the stored sort state before SetSort changes it and writes it back through the
            // response.
            iPNetworkManager.ReadCookies(Request, Response);
            iPNetworkManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }

        [Authorize(Roles = "admin")]
        [Route("ProvidesAndRates/IPNetworks/Delete/{id:int}")]
        [HttpPost]
        public IActionResult Delete(int id)
        {
            // An id of 0 is rejected without calling the manager.
            if (id == 0)
            {
                return Json(new { Success = false });
            }
            else
            {
                bool c = iPNetworkManager.Delete(id);
                if (c) LogHelper.WriteStatus(User, this, $"IP Network (id: {id}) removed.");
                return Json(new { Success = c });
            }
        }

        [Authorize(Roles = "admin")]
        [Route("ProvidesAndRates/IPNetworks/Edit")]
        [HttpPost]
        public IActionResult Edit()
        {
            // Parsed outside the try block, so a missing or non-numeric ProviderID throws instead
            // of returning the JSON error.
            int contextID = int.Parse(Request.Form["ProviderID"][0]);
            Models.IPNetworkModel model;
            bool b;
            try
            {
                model = new Models.IPNetworkModel
                {
                    ID = int.Parse(Request.Form["ID"][0]),
                    CategoryID = int.Parse(Request.Form["CategoryID"][0]),
                    RateID = int.Parse(Request.Form["RateID"][0]),
                    Description = Request.Form["Description"][0],
                    Network = Request.Form["Network"][0],
                    Mask = Request.Form["Mask"][0]
                };
            }
            catch
            {
                LogHelper.WriteStatus(User, this, $"Cannot edit IP Network.");
                return Json(new { Success = false, ex = Resources.Resource.DestinationErrorMessage3 });
            }

            // An ID of 0 marks a new record, which is added under provider contextID. Any other ID
            // updates the existing record, and no provider is passed.
            if (model.ID == 0)
            {
                b = iPNetworkManager.Add(model, contextID);
            }
            else
            {
                b = iPNetworkManager.Edit(model);
            }

            if (b)
            {
                if (model.ID == 0) LogHelper.WriteStatus(User, this, $"Add new IP Network - '{model.Network}'.");
                else LogHelper.WriteStatus(User, this, $"IP Network (id: {model.ID}) was edited.");
            }

            return Json(new { Success = b });
        }

        [Route("ProvidesAndRates/IPNetworks/Get/{id:int}")]
        [HttpPost]
        public IActionResult Get(int id)
        {
            Models.IPNetworkModel model = iPNetworkManager.GetIPNetwork(id);
            return Json(new
            {
                Success = model != null,
                ipnetwork = model
            });
        }

        [Route("ProvidesAndRates/IPNetworks/Export/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> Export(int ID, string type)
        {
            try
            {
                // Headers are set before Save so the exported file uses localized column names.
                LocalizationForExport();

                // The manager holds the full provider list, unfiltered and unsorted, and is passed
                // to Save as the data source.
                iPNetworkManager.ForExport = iPNetworkManager.Load(ID);
                TariscopeExportFileManager exportFileManager = new TariscopeExportFileManager();
                exportFileManager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                // The default shares the xlsx branch, so an unknown or null type exports as Excel.
                // Only csv changes the path, which gets ".txt" appended.
                switch (type)
                {
                    case "xlsx":
                    default:
                        iPNetworkManager.Format = ExportTo.Excel;
                        break;
                    case "html":
                        iPNetworkManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        iPNetworkManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        iPNetworkManager.Format = ExportTo.Pdf;
                        break;
                }

                await exportFileManager.Save(iPNetworkManager.Format, iPNetworkManager, ExportFilePath);
                // The path is registered only after Save returns. The full server path is what the
                // client later sends to DownloadExport.
                issuedExportFiles.TryAdd(ExportFilePath, true);

                LogHelper.WriteStatus(User, this, "Export IP Networks to " + type + ".");

                return Json(new
                {
                    Success = ExportSuccess,
                    fileName = ExportFilePath
                });
            }
            catch (Exception ex)
            {
                // The client receives the exception message and stack trace.
                return Json(new
                {
                    Success = false,
                    ExceptionMessage = ex.Message,
                    StackTrace = ex.StackTrace
                });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_ip_networks")
        {
            // TryRemove lets each issued path be served only once. A repeat or unregistered path
            // returns null.
            if (!string.IsNullOrWhiteSpace(file) && issuedExportFiles.TryRemove(file, out _))
            {
                // The bytes are read into memory first, so the file can be deleted before the
                // response is sent.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                // Time parts are not zero-padded. For month 1, day 3, 9:05:07, the year is
                // followed by "13957".
                return File(fileBytes, MediaTypeNames.Application.Octet, $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Runs inside Save, while Export awaits it.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Indexes 0 to 5 set the export column headers in order: ID, description, network,
            // mask, rate, category.
            iPNetworkManager.ColumnHeaders[0] = "ID";
            iPNetworkManager.ColumnHeaders[1] = Resources.Resource.CustomerServicesTableDescription;
            iPNetworkManager.ColumnHeaders[2] = Resources.Resource.IPNetworksNetwork;
            iPNetworkManager.ColumnHeaders[3] = Resources.Resource.IPNetworksMask;
            iPNetworkManager.ColumnHeaders[4] = Resources.Resource.DestinationCodesTableRate;
            iPNetworkManager.ColumnHeaders[5] = Resources.Resource.DestinationCodesTableCategory;
        }
    }
}
