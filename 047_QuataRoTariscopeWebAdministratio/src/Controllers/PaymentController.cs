/*
 * Builds a list of payments in an ASP.NET Core MVC controller, either by importing an uploaded
 * table file or by manual entry, and lets the user edit and save that list through AJAX calls. The
 * file path runs as a series of requests: FromFile rebuilds the match list, LoadFile stores the
 * upload and returns its table names, GetPreData previews a table and guesses its columns,
 * SetMatch and SetDateFormat configure the import, and Check turns the configured import into
 * payments. Both paths render the shared Payments view, and the add, edit, delete and save actions
 * all work on the list held by paymentsManager.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
	[ServiceFilter(typeof(AccessMenuItems))]
    [Microsoft.AspNetCore.Authorization.Authorize(Policy = "adminandcomp")]
    public class PaymentController : BaseManagementController
    {
        /// <summary>
        /// Import settings and the current payment list live in these injected managers, because a
        /// controller instance serves only one request.
        /// </summary>
        private readonly PaymentsImportManager paymentsImportManager;
        private readonly PaymentsManager paymentsManager;

        public PaymentController(PaymentsImportManager paymentsImportManager, PaymentsManager paymentsManager)
        {
            this.paymentsImportManager = paymentsImportManager;
            this.paymentsManager = paymentsManager;            
        }

        #region From file
        [Route("Payments/File")]
        [HttpGet]
        public IActionResult FromFile()
        {
            paymentsImportManager.BuildMatchList();            
            return View();
        }

        [Route("Payments/LoadFile")]
        [HttpPost]
        public async Task<IActionResult> LoadFile(string type, string table)
        {
            paymentsImportManager.SetFileType(type);

            // Only the first uploaded file is used, and a request with no files gets a failure
            // response.
            var file = !Request.Form.Files.Any() ? null : Request.Form.Files[0];
            
            if (file == null)
            {
                return Json(new { success = false });
            }

			// The upload is written to disk first because GetTablesName takes a path; success is
			// false when no table names come back.
			List<string> tables = paymentsImportManager.GetTablesName(await SaveFileToTemp(file));

			return Json(new { success = tables.Count > 0, tables = tables });
        }
        
        [Route("Payments/GetPreData")]
        [HttpPost]
        public IActionResult GetPreData(string table)
        {
            var data = paymentsImportManager.PreloadFile(table);
            var columns = paymentsImportManager.TryDetectColumns();
            
            var json = JsonConvert.SerializeObject(data);

            // The preview is a two-dimensional array, and a null top-left cell is reported as a
            // failed preview.
            return Json(new { success = data[0, 0] != null, data = json, columns = columns });
        }

        [Route("Payments/SetMatch")]
        [HttpPost]
        public IActionResult SetMatch(string Mathces)
        {
            bool result = paymentsImportManager.SetMatches(Mathces);
            // A blank first date is replaced by the resource placeholder text before it is sent to
            // the client.
            string firstDateFromFile = paymentsImportManager.GetFirstDateFromFile();

            return Json(new { success = result,
                              firstDate = string.IsNullOrWhiteSpace(firstDateFromFile) ? Resource.DicEmptyValue : firstDateFromFile
            });
        }

        [Route("Payments/SetDateFormat")]
        [HttpPost]
        public IActionResult SetDateFormat(string DateFormat)
        {
            paymentsImportManager.DateFormat = DateFormat;

            return Json(new { success = true });
        }

        [Route("Payments/Check")]
        [HttpGet]
        public IActionResult Check()
        {
            paymentsManager.SetPayments(paymentsImportManager.GeneratePayments());

            // The current and maximum cost both start at this total of all generated payments.
            decimal totalSum = paymentsManager.Payments.Sum(x => x.Payment.Amount);

            // "#0.00" gives two decimals, and the comma is replaced so the client always gets a
            // dot, e.g. 1234.5 formats as "1234,50" under a comma culture and is sent as
            // "1234.50".
            ViewBag.CurrentCost = totalSum.ToString("#0.00").Replace(',', '.');
            ViewBag.MaxCost = totalSum.ToString("#0.00").Replace(',', '.');

            ViewBag.Abonents = paymentsManager.GetAbonents();

            ViewBag.ShowLoaded = true;
            // The all-loaded message is shown when Loaded reaches TotalPayments; otherwise, e.g. 8
            // of 10, both counts are formatted into the partial message.
            ViewBag.LoadedMessage = paymentsImportManager.Loaded >= paymentsImportManager.TotalPayments ? Resource.LoadedAllPayments :
				string.Format(Resource.LoadedNotAllPayments, paymentsImportManager.Loaded, paymentsImportManager.TotalPayments);

            return View("Payments");
        }
        #endregion

        #region Manual
        [Route("Payments/Manual")]
        [HttpGet]
        public IActionResult Manual()
        {
            ViewBag.ShowLoaded = false;
			ViewBag.LoadedMessage = string.Empty;

            ViewBag.CurrentCost = "0.00";
            ViewBag.MaxCost = "1000.00";

            // Calls the parameterless SetPayments overload, and abonents come from GetAbonents2
            // rather than the GetAbonents used by Check.
            paymentsManager.SetPayments();

            ViewBag.Abonents = paymentsManager.GetAbonents2();
            
            return View("Payments");
        }
        #endregion

        #region AJAX        
        [Route("Payments/Get")]
        [HttpGet]
        public IActionResult Get()
        {
            return PartialView("PaymentsTable", paymentsManager.Payments);
        }

        [Route("Payments/Add")]
        [HttpPost]
        public IActionResult AddPayment(int ID, decimal Cost, string PaymentDate, string Bank, string Description, int PaymentType)
        {           
            // DateTime.Parse uses the current culture and throws when the posted date text cannot
            // be read.
            var payment = paymentsImportManager.GeneratePayment(ID, Cost, DateTime.Parse(PaymentDate), 
                Bank, Description, PaymentType);

            paymentsManager.Payments.Add(new Models.PaymentItemModel(payment));

            return Json(new { success = true, totalSum = paymentsManager.Payments.Sum(x => x.Payment.Amount).ToString("#0.00").Replace(',', '.') });
        }

        [Route("Payments/Delete")]
        [HttpPost]
        public IActionResult DeletePayment(string ID)
        {
            paymentsManager.DeletePaymentFromList(ID);
            return Json(new { success = true, totalSum = paymentsManager.Payments.Sum(x => x.Payment.Amount).ToString("#0.00").Replace(',', '.') });
        }

        [Route("Payments/GetForEdit")]
        [HttpPost]
        public IActionResult GetForEdit(string ID)
        {
            return Json(new { success = true, payment = paymentsManager.GetPayment(ID)});
        }

        [Route("Payments/Edit")]
        [HttpPost]
        public IActionResult Edit(string PaymentID, int AbonentID, decimal Cost, string PaymentDate, string Bank, string Description, int PaymentType)
        {								
            // Edit builds a new item instead of changing the old one, then removes the old entry
            // by ID and appends the new one, so the edited payment moves to the end of the list.
            var payment = new Models.PaymentItemModel(paymentsImportManager.GeneratePayment(AbonentID, Cost, DateTime.Parse(PaymentDate),
                Bank, Description, PaymentType));

            paymentsManager.DeletePaymentFromList(PaymentID);
            paymentsManager.Payments.Add(payment);

            return Json(new { success = true, totalSum = paymentsManager.Payments.Sum(x => x.Payment.Amount).ToString("#0.00").Replace(',', '.') });
        }

        [Route("Payments/Save")]
        [HttpPost]
        public IActionResult Save()
        {
            int result = paymentsManager.Save();
            // The log records how many payments Save reports against how many were in the list.
            LogHelper.WriteStatus(this.User, this, $"Saved {result} from {paymentsManager.Payments.Count} into database.");
            return Json(new { success = true });
        }
        #endregion
        
        /// <summary>
        /// NonAction keeps this public helper from being routed as an action.
        /// </summary>
        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            // Files go into a TariscopeWebAdmin subfolder of the system temp directory, which is
            // created on first use.
            string temp = Path.GetTempPath() + "\\TariscopeWebAdmin\\";

            if(!Directory.Exists(temp))
            {
                Directory.CreateDirectory(temp);
            }

            // Only the name part of the client's file name is kept, and FileMode.Create overwrites
            // an earlier upload with the same name.
            string fileName = Path.GetFileName(file.FileName);

            using (var fileStream = new FileStream(temp + "\\" + fileName, FileMode.Create))
            {
                await file.CopyToAsync(fileStream);
            }

            return temp + "\\" + fileName;
        }
    }
}
