/*
 * Serves an admin-only, step-by-step import of telephone codes from an uploaded file, passing each
 * step to the injected TelephoneCodesImportManager. The page loads lookup lists, the upload is
 * saved to a temp folder and its table names are returned, then a table is previewed with guessed
 * column positions. Column matches and import settings are then stored on the manager, the import
 * is started, and progress is polled. GetStatus reads static members of the manager class, so the
 * status it reports is not tied to this controller instance.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [Authorize(Roles = "admin")]
    public class TelephoneCodesImportController : BaseManagementController
    {
        private readonly TelephoneCodesImportManager telephoneCodesImportManager;

        public TelephoneCodesImportController(TelephoneCodesImportManager telephoneCodesImportManager)
        {
            this.telephoneCodesImportManager = telephoneCodesImportManager;
        }

        [Route("TelephoneCodes/Import")]
        public IActionResult Index()
        {
            // The match list is built before the view is returned, so later steps that set matches
            // have it in place.
            telephoneCodesImportManager.BuildMatchList();
            ViewBag.Planes = telephoneCodesImportManager.GetRatePlans();
            ViewBag.Providers = telephoneCodesImportManager.GetProviders();
            ViewBag.Currencies = telephoneCodesImportManager.GetCurrencies();
            return View();
        }

        [Route("TelephoneCodes/LoadFile")]
        [HttpPost]
        public async Task<IActionResult> LoadFile(string type, string table)
        {
            telephoneCodesImportManager.SetFileType(type);
            IFormFile file = Request.Form.Files[0];

            if (file == null)
            {
                return Json(new
                {
                    success = false
                });
            }

            // The upload is written to disk first, and the manager reads table names from the
            // saved path rather than from the request stream.
            string fileName = await SaveFileToTemp(file);
            List<string> tables = telephoneCodesImportManager.GetTablesName(fileName);

            // Success is true only if the manager found at least one table name in the file.
            return Json(new
            {
                success = tables.Count > 0,
                tables = tables
            });
        }

        [Route("TelephoneCodes/GetPreData")]
        [HttpPost]
        public IActionResult GetPreData(string table)
        {
            string[,] data = telephoneCodesImportManager.PreloadFile(table);
            int[] autoSense = telephoneCodesImportManager.TryDetectColumns();

            // Success rests on the first cell of the preview alone, so a table whose top-left
            // value is null reports failure. Newtonsoft turns the two-dimensional array into
            // nested JSON arrays, and the client receives them inside a string field.
            return Json(new
            {
                success = data[0, 0] != null,
                data = JsonConvert.SerializeObject(data),
                sense = autoSense
            });
        }

        [Route("TelephoneCodes/SetMatch")]
        [HttpPost]
        public IActionResult SetMatch(string mathces)
        {
            // The parameter name must match the posted form field name for model binding to fill
            // it.
            return Json(new
            {
                success = telephoneCodesImportManager.SetMatches(mathces)
            });
        }

        [Route("TelephoneCodes/SaveSettings")]
        [HttpPost]
        public IActionResult SaveSettings(bool OnlyCodes, int DefProvider, int DefPlan, int Currency, string Description, bool Rounding, bool UpdateCodes)
        {
            // The settings are copied onto the manager as they arrive, with no checks on the ids
            // or the description.
            telephoneCodesImportManager.ImportOnlyCodes = OnlyCodes;
            telephoneCodesImportManager.DefaultProvider = DefProvider;
            telephoneCodesImportManager.DefaultPlan = DefPlan;
            telephoneCodesImportManager.UpdateCodes = UpdateCodes;
            telephoneCodesImportManager.Currency = Currency;
            telephoneCodesImportManager.Rounding = Rounding;
            telephoneCodesImportManager.Description = Description;

            return Json(new { success = true });
        }

        [Route("TelephoneCodes/Start")]
        [HttpPost]
        public IActionResult Start()
        {
            QuataRo.Tariscope.WebAdministration.Helpers.LogHelper.WriteStatus(User, this, "Start import telephone codes from file.");
            // The response says nothing about how the import turned out, so the client learns of
            // completion and counts by polling GetStatus.
            telephoneCodesImportManager.Start();
            return Json(new { success = true });
        }

        [Route("TelephoneCodes/GetStatus")]
        [HttpPost]
        public IActionResult GetStatus()
        {
            return Json(new
            {
                success = true,
                completed = TelephoneCodesImportManager.IsCompleted,
                issuccess = TelephoneCodesImportManager.IsSuccess,
                msg = TelephoneCodesImportManager.Message,
                progress = TelephoneCodesImportManager.Percent,
                codes = TelephoneCodesImportManager.NewCodes,
                categories = TelephoneCodesImportManager.NewCategories,
                plans = TelephoneCodesImportManager.NewRates
            });
        }

        /// <summary>
        /// Marked NonAction so the public helper cannot be reached as a route.
        /// </summary>
        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            string path = System.IO.Path.GetTempPath() + "\\TariscopeWebAdmin\\";
            // Only the last segment of the client's file name is kept, so "dir\codes.xls" becomes
            // "codes.xls" inside the temp folder.
            string fileName = System.IO.Path.GetFileName(file.FileName);

            if (!System.IO.Directory.Exists(path))
            {
                System.IO.Directory.CreateDirectory(path);
            }

            // FileMode.Create replaces any earlier upload that has the same name.
            using (System.IO.FileStream stream = new System.IO.FileStream(path + "\\" + fileName, System.IO.FileMode.Create))
            {
                await file.CopyToAsync(stream);
            }

            return path + "\\" + fileName;
        }
    }
}
