/*
 * Admin-only MVC controller for the SureTax integration: it stores the four SureTax credentials,
 * maps Tariscope customer services to SureTax service codes, imports codes from an uploaded
 * spreadsheet and runs a monthly tax rating. Each new instance calls InitSureTax, which builds the
 * rating service, the spreadsheet reader and the database model, makes sure the SureTax tables
 * exist, and loads the credentials into a list that the actions read by position. Rating gathers
 * the charged services for a month and turns each one into a numbered item of a single batch
 * request. It sends that batch to the stored link and writes the returned taxes back.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.SureTax.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using TaxRatingService;
using TaxRatingService.DbModel;
using TaxRatingService.Rating;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Integrations
{
    /// <summary>
    /// Only users in the "admin" role can reach any action here.
    /// </summary>
    [Authorize(Roles = "admin")]
    public class SureTaxController : BaseManagementController
    {
        RateService rService;
        List<SureTaxServiceType> stServ;
        DBModel db;
        SureTaxServicesReader sr;
        DBInit dbInit;
        /// <summary>
        /// Read by position: 0 business unit, 1 client number, 2 validation key, 3 service link,
        /// the same order SaveCredentials passes them to SetCredentials.
        /// </summary>
        List<string> credentials;

        /// <summary>
        /// InitSureTax runs here, so the tables exist and the credentials are loaded before any
        /// action runs.
        /// </summary>
        public SureTaxController()
        {
            InitSureTax();
        }

        [Route("Integrations/SureTax"), HttpGet]
        public IActionResult SureTax()
        {
            // If the list is null or has fewer than four entries, all four fields fall back to
            // empty strings, even the ones that could have been read.
            try
            {
                ViewBag.Busines = credentials[0];
                ViewBag.Client = credentials[1];
                ViewBag.ValidKey = credentials[2];
                ViewBag.Link = credentials[3];
            }
            catch
            {
                ViewBag.Busines = string.Empty;
                ViewBag.Client = string.Empty;
                ViewBag.ValidKey = string.Empty;
                ViewBag.Link = string.Empty;
            }

            ViewBag.Services = new CustomerServicesManager().GetServicesList();
            db.GetSTServices(out stServ);
            // Builds a dictionary keyed by service code, each value "Description~Key";
            // ToDictionary throws if two SureTax services share a Key.
            ViewBag.SureTaxServices = stServ.Select(item => new { Key = item.Key, Value = item.Description + "~" + item.Key }).ToDictionary(x => x.Key, y => y.Value);

            return View("~/Views/Integrations/List/SureTax.cshtml");
        }

        [Route("Integrations/SureTax/GetRelated"), HttpGet]
        public IActionResult GetRelated()
        {
            return PartialView("~/Views/Integrations/Tables/SureTaxRelatedServicesTables.cshtml", db.LoadRelatedLinks());
        }

        [Route("Integrations/SureTax/SaveCredentials"), HttpPost]
        public IActionResult SaveCredentials()
        {
            // Form fields are passed in the same order that the credentials list is later read in.
            db.SetCredentials(Request.Form["BusinessUnit"], Request.Form["ClientNumber"], Request.Form["ValidationKey"], Request.Form["SureTaxLink"]);
            LogHelper.WriteStatus(User, this, "Update SureTax integration credentials.");            
            return Json( new { isOk = true });
        }

        [Route("Integrations/SureTax/DeleteBinding"), HttpPost]
        public IActionResult DeleteBinding()
        {
            // DeleteLink takes the SureTax code first and the Tariscope service second, the
            // reverse of the order LinkServices uses below.
            db.DeleteLink(Request.Form["ST"], Request.Form["TS"]);
            LogHelper.WriteStatus(User, this, $"Deleted the link between {Request.Form["TS"]} and {Request.Form["ST"]}.");
            return Json(new { isOk = true });
        }

        [Route("Integrations/SureTax/MakeBind"), HttpPost]
        public IActionResult MakeBind()
        {
            db.LinkServices(Request.Form["TS"], Request.Form["ST"]);
            LogHelper.WriteStatus(User, this, $"Created a link between {Request.Form["TS"]} and {Request.Form["ST"]}.");
            return Json(new { isOk = true });
        }

        [Route("Integrations/SureTax/AddCode"), HttpPost]
        public IActionResult AddCode(string Name,string Code)
        {
            // Name and Code are bound from the request by parameter name.
            db.InsertNewSureTaxCode(Name,Code);
            LogHelper.WriteStatus(User, this, "Added a new SureTax service with name " + Name + " and code " + Code + ".");
            return Json(new { isOk = true});
        }

        [Route("Integrations/SureTax/AddCode/UploadFile"), HttpPost]
        public async Task<IActionResult> UploadFile()
        {
            // Only the first uploaded file is used.
            var file = Request.Form.Files[0];
            if (file == null) return Json(new { isOk = false });
            var path = await SaveFileToTemp(file);
            try
            {
                // Any exception from the reader is logged with its message and reported to the
                // client as isOk false.
                sr.Read(path);
                LogHelper.WriteStatus(User, this, "Imported the SureTax services from file sucessfully.");
                return Json(new { isOk = true });
            }
            catch (Exception ex)
            {
                LogHelper.WriteStatus(User, this, "Can not import the SureTax services from file. Message: " + ex.Message);
                return Json(new { isOk = false });
            }
            
        }

        [Route("Integrations/SureTax/Rate/{Year:int}/{Month:int}"), HttpPost]
        public IActionResult Rate(int Year, int Month, bool Recharge)
        {
            LogHelper.WriteStatus(User, this, "SureTax tax rating begin.");
            // Rebuilds the services and reloads the credentials, so this batch starts from a fresh
            // RateService.
            InitSureTax();
            Dictionary<int, string> KVP = new Dictionary<int, string>();
            List<string> moreInfoOnFails = new List<string>();
            try
            {
                var nonP = db.GetNonProfitAbonents();
                Response response = new Response();
                response.OnMessage += Db_OnMessage;
                Request tWSrequest = new Request();
                List<AccHistoryModel> historyRow;
                // Rates the month that starts on its first day; a Month outside 1–12 makes the
                // DateTime constructor throw, which the general catch below reports.
                historyRow = rService.GetChargedServices(Recharge, new DateTime(Year, Month, 1), credentials[0], credentials[1], credentials[2]);
                // Rows whose charge is exactly 0.0 are dropped before any line numbers are given
                // out.
                var zeroCharges = historyRow.Where(x => x.Charge == 0.0).ToList();
                for(int i = 0; i < zeroCharges.Count; i++)
                {
                    historyRow.Remove(zeroCharges[i]);
                }

                if (historyRow.Count == 0) return Json(new
                {
                    isOk = false,
                    msg = Resources.Resource.NoServiceToTaxMsg,
                    aggregatedMessage = moreInfoOnFails
                });

                for (int i = 0; i < historyRow.Count; i++)
                {
                    var rq = rService.Process(historyRow[i], new DateTime(Year, Month, 1));
                    // A row that cannot be turned into a request stops the whole batch before
                    // anything is sent, and the message names its abonent.
                    if (rq == null) return Json(new
                    {
                        isOk = false,
                        msg = string.Format(Resource.UnassignedNumberType,historyRow[i].AbonentID),
                        aggregatedMessage = moreInfoOnFails
                    });
                    KVP.Add(i + 1, historyRow[i].ID);
                   
                    // AbonentID and ID must parse as integers, or a FormatException goes to the
                    // general catch; for non-profit abonents the row's history ID is added to
                    // their list.
                    var tempAb = nonP.FirstOrDefault(x => x.ID == int.Parse(historyRow[i].AbonentID));
                    if (tempAb != null) tempAb.AHIDs.Add(int.Parse(historyRow[i].ID));
                    rq.SetInvoiceAndCustomerNumber(historyRow[i].AbonentID);
                    rService.AddItem(rq, i + 1);
                }
                // Read only after every item has been added, so it holds the full batch.
                string request = rService.GetRequest;
                LogHelper.WriteStatus(User, this, "Request: " + request);
                string res = tWSrequest.GetResponse(request, credentials[3]);
                LogHelper.WriteStatus(User, this, "Response: " + res);
                // Returns how many services were taxed and adds per-item failure details to
                // moreInfoOnFails.
                var c = response.WriteTaxes(res, KVP, nonP, ref moreInfoOnFails);
                LogHelper.WriteStatus(User, this, $"{c.ToString()} of {historyRow.Count} sevices taxed.");
                LogHelper.WriteStatus(User, this, "SureTax tax rating end.");
                // For example, c = 8 with 10 rows gives a message built from 8 and 10.
                return Json(new { isOk = true, msg = string.Format(Resources.Resource.SureTaxRateSaccessMsg, c, historyRow.Count), aggregatedMessage = moreInfoOnFails });
            }
            catch (OperationCanceledException e)
            {
                Logger.Debug("SureTax tax operation canceled.");
                return Json(new { isOk = false, msg = e.Message, aggregatedMessage = moreInfoOnFails });
            }
            catch (Exception ex)
            {
                Logger.Debug("SureTax tax rating error.");
                Logger.Exception(ex);
                return Json(new { isOk = false, msg = ex.Message, aggregatedMessage = moreInfoOnFails });
            }
        }

        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            // A working folder under the system temp path, created the first time it is needed.
            var temp = Path.GetTempPath() + @"\TariscopeWebAdmin\";
            if (!Directory.Exists(temp)) Directory.CreateDirectory(temp);
            // GetFileName drops any directory part of the client's file name; ".xlsx" is always
            // appended, and FileMode.Create overwrites an earlier upload with the same name.
            var fileName = Path.GetFileName(file.FileName);
            using (var fileStream = new FileStream(temp + @"\" + fileName + ".xlsx", FileMode.Create))
            {
                await file.CopyToAsync(fileStream);
            }
            
            // Builds the same path as the stream above so that the reader opens the saved file.
            return temp + @"\" + fileName + ".xlsx";
        }

        [NonAction]
        private void Db_OnMessage(object sender, SureTax.EventArgs.MessageEventArgs e)
        {
            LogHelper.WriteStatus(User, this, "SureTax integration internal message: '" + e.Message + "'.");

        }

        [NonAction]
        private void InitSureTax()
        {
            rService = new RateService();
            rService.OnMessage += Db_OnMessage;
            sr = new SureTaxServicesReader();
            db = new DBModel();
            // ConnectionString is static, so it is set for every DBModel before the table checks
            // and the credential read below.
            DBModel.ConnectionString = TariscopeSettings.Connection.ConnectionString;
            db.OnMessage += Db_OnMessage;
            dbInit = new DBInit();
            // Each call creates its table or view only when it is needed, so running them on every
            // construction is repeatable.
            dbInit.InitializeSureTaxExemptionsTableIfNeeded();
            dbInit.InitializeSureTaxExemptionsLinkTableIfNeeded();
            dbInit.InitializeSureTaxExLinkViewTableIfNeeded();
            dbInit.InitializeSureTaxServicesTableIfNeeded();
            dbInit.InitializeSureTaxLinkTableIfNeeded();
            dbInit.InitializeSureTaxLinkViewTableIfNeeded();
            dbInit.InitializeSureTaxCredentialsTableIfNeeded();
            // Credentials are read last, after their table is known to exist.
            db.GetCredentials(out credentials);
            
        }

    }
}
