/*
 * Serves the telephone codes admin screens: it renders code lists as a tree or as paged tables,
 * edits codes and their per-provider tariffs, and imports codes from an uploaded or downloaded
 * file. The listing actions first load cookie state through TelephoneCodesManager and then read
 * its sort settings or build and run a query. The import is a chain of requests. Upload or
 * LoadOnlineCodes store a file path in session, GetContries reads countries from that file, and
 * StartImportFromFile launches the import. GetImportProcess then polls progress from
 * ImportFromFileManager.StoreBuffer, which this controller's event handlers fill in.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    public class TelephoneCodesController : BaseManagementController
    {
        /// <summary>
        /// Cookie name for the multiselect UI state, written by SaveMultiselectState and read back
        /// with a fallback of "e".
        /// </summary>
        public const string MULTISELECT_KEY = "Multiselect";
        /// <summary>
        /// Cookie name for the tree-disable UI state, paired with SaveDisTreeState in the same way
        /// as the multiselect key.
        /// </summary>
        public const string DISABLE_TREE_KEY = "Disabletree";
        /// <summary>
        /// Session key holding the path of the import file; Upload and LoadOnlineCodes write it,
        /// GetContries and StartImportFromFile read it.
        /// </summary>
        public const string TELEPHONES_PATH_KEY = "TelephonesImportFileKey";

        /// <summary>
        /// Keys into the static ImportFromFileManager.StoreBuffer. StartImportFromFile resets them,
        /// the two event handlers update them and GetImportProcess returns them as p through p5.
        /// </summary>
        public const string IS_COMPLETED_KEY = "CompletedImportKey";
        public const string IS_COMPLETED_MESSAGE_KEY = "CompletedImportMessageKey";
        public const string IS_COMPLETED_RESULT_KEY = "CompletedImportResultKey";
        public const string IMPORT_CURRENT_COUNTRY_KEY = "CurrentImportCountryKey";
        public const string TOTAL_COUNTRIES = "TotalCountriesKey";
        public const string IMPORTED_COUNTRIES = "ImportedCountriesKey";
        public TelephoneCodesController(
            TelephoneCodesManager telephoneCodesManager,
            Managers.ProvidersManager providersManager,
            ImportFromFileManager importFromFileManager,
            FileDownloaderManager fileDownloaderManager)
        {
            this.telephoneCodesManager = telephoneCodesManager;
            this.providersManager = providersManager;
            this.importFromFileManager = importFromFileManager;
            this.fileDownloaderManager = fileDownloaderManager;
        }

        private readonly TelephoneCodesManager telephoneCodesManager;
        private readonly Managers.ProvidersManager providersManager;
        private readonly ImportFromFileManager importFromFileManager;
        private readonly FileDownloaderManager fileDownloaderManager;

        [Route("TelephoneCodes/Provider/{ID:int}")]
        [HttpGet]
        public IActionResult IndexProvider(int ID)
        {
            // ReadCookies is called before SortColumnName is read, the same order every view and
            // listing action here keeps.
            telephoneCodesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = telephoneCodesManager.SortColumnName;
            ViewBag.CategoryList = telephoneCodesManager.LoadCategories();
            ViewBag.Tariffs = telephoneCodesManager.GetTariffs(ID);
            ViewBag.ID = ID;
            // "e" is the value ReadCookie is given as the fallback; the save actions also write
            // "e" when no state is posted.
            ViewBag.MultiState = telephoneCodesManager.ReadCookie(Request, Response, MULTISELECT_KEY, "e");
            ViewBag.DisTree = telephoneCodesManager.ReadCookie(Request, Response, DISABLE_TREE_KEY, "e");

            // Builds the heading shown with the provider's codes, for example "<provider name>, "
            // followed by the outgoing or incoming direction text chosen by IsOutgoing.
            ViewBag.ProviderName = providersManager.GetProviderName(ID) + ", " + (providersManager.IsOutgoing(ID) ? Resource.OutgoingDirection : Resource.IncomingDirection);

            return View("ProviderCodes");
        }

        [Route("TelephoneCodes/SaveMultiselectState")]
        [HttpPost]
        public IActionResult SaveMultiselectState(string state)
        {
            // A null posted state is stored as "e", so the cookie is always written with a value.
            telephoneCodesManager.WriteCookie(Response, MULTISELECT_KEY, state ?? "e");
            return Json(new { r = true });
        }

        [Route("TelephoneCodes/SaveDisTree")]
        [HttpPost]
        public IActionResult SaveDisTreeState(string state)
        {
            telephoneCodesManager.WriteCookie(Response, DISABLE_TREE_KEY, state ?? "e");
            return Json(new { r = true });
        }

        [Route("TelephoneCodes")]
        [HttpGet]
        public IActionResult Index()
        {
            telephoneCodesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = telephoneCodesManager.SortColumnName;
            ViewBag.DisTree = telephoneCodesManager.ReadCookie(Request, Response, DISABLE_TREE_KEY, "e");
            ViewBag.MultiState = telephoneCodesManager.ReadCookie(Request, Response, MULTISELECT_KEY, "e");
            return View();
        }

        #region actions

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Cookies are loaded before SetSort so the manager starts from the current sort state.
            // The column it reports back comes from CurrentSortColumnName.
            telephoneCodesManager.ReadCookies(Request, Response);
            telephoneCodesManager.SetSort(Response, colName);

            return Json(new { r = true, SortCol = telephoneCodesManager.CurrentSortColumnName });
        }

        [Route("TelephoneCodes/Tree")]
        [HttpGet]
        public IActionResult Tree(int ProviderID)
        {
            telephoneCodesManager.ReadCookies(Request, Response);

            ViewBag.SortColName = telephoneCodesManager.SortColumnName;
            ViewBag.SortDir = telephoneCodesManager.IsAsc;
            // ProviderID is bound from the query; when absent it is 0, which yields the general
            // (non-provider) view.
            ViewBag.IsProviderView = ProviderID > 0;

            return PartialView("Tables/TreeTable", telephoneCodesManager.Load());
        }

        [Route("TelephoneCodes/Table/{Offset:int}/{Fetch:int}")]
        [HttpGet]
        public IActionResult Table(int Offset, int Fetch, string Search, int ProviderID)
        {
            telephoneCodesManager.ReadCookies(Request, Response);

            ViewBag.SortColName = telephoneCodesManager.SortColumnName;
            ViewBag.SortDir = telephoneCodesManager.IsAsc;
            ViewBag.IsProviderView = ProviderID > 0;

            // The query is built from the web culture, the search text, the Offset/Fetch paging
            // window and the provider. Table renders the rows as HTML, while GetRows returns the
            // same kind of result as JSON.
            string sql = telephoneCodesManager.BuildQuery(telephoneCodesManager.GetWebCulture(), Search, Offset, Fetch, ProviderID);
            List<TelephoneCodeInfo> list = telephoneCodesManager.Load(sql);

            return PartialView("Tables/NonTreeTable", list);
        }

        [Route("TelephoneCodes/GetRows/{Offset:int}/{Fetch:int}")]
        [HttpPost]
        public IActionResult GetRows(int Offset, int Fetch, string Search, int ProviderID)
        {
            telephoneCodesManager.ReadCookies(Request, Response);
            ViewBag.IsProviderView = ProviderID > 0;

            string sql = telephoneCodesManager.BuildQuery(telephoneCodesManager.GetWebCulture(), Search, Offset, Fetch, ProviderID);
            return Json(new { r = true, l = telephoneCodesManager.Load(sql) });
        }


        [Route("TelephoneCodes/Childs/{ID:int}")]
        [HttpPost]
        public IActionResult GetChilds(int ID, int ProviderID)
        {
            // Loads the direct children of code ID for the given provider. The r flag is false
            // when there are no children, which the client can use to tell a leaf from a branch.
            var list = telephoneCodesManager.Load(ID, ProviderID);
            return Json(new { r = list.Count > 0, l = list });
        }


        [Route("TelephoneCodes/GetTariff/{ID:int}/{ProviderID:int}")]
        [HttpPost]
        public IActionResult GetTariff(int ID, int ProviderID)
        {
            return Json(new { r = true, i = telephoneCodesManager.GetTariff(ID, ProviderID) });
        }


        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/SetTariff/{TariffID:int}/{ProviderID:int}/{CategoryID:int}/{CallType:int}")]
        [HttpPost]
        public IActionResult SetTariff(int TariffID, int ProviderID, int CategoryID, int CallType, string IDs, bool ToAll)
        {
            // IDs is the raw posted string of code ids, passed to the manager unchanged; ToAll is
            // forwarded with the category and call type. The change is logged after the call
            // returns.
            telephoneCodesManager.SetTariff(IDs, TariffID, ProviderID, CategoryID, CallType, ToAll);

            LogHelper.WriteStatus(User, this, string.Format("For codes (ids: {0}) the tariff settings changed. Tariff id - {1}", IDs, TariffID));

            return Json(new { r = true });
        }


        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/DeleteTariff/{ProviderID:int}")]
        [HttpPost]
        public IActionResult DeleteTariff(int ProviderID, string IDs, bool ToAll)
        {
            // Removes tariff assignments for the provider from the codes in IDs, or from all codes
            // when ToAll is set, then logs the ids.
            telephoneCodesManager.DeleteTariff(ProviderID, IDs, ToAll);

            LogHelper.WriteStatus(User, this, "Tariffs (id: " + IDs + ") removed.");

            return Json(new { r = true });
        }

        #endregion

        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/Add")]
        [HttpPost]
        public IActionResult AddCode()
        {
            // Form fields are parsed strictly: a missing or malformed date, parent id or boolean
            // makes Parse throw, and the exception leaves the action uncaught. bool.Parse accepts
            // "true"/"false" in any case.
            DateTime from = DateTime.Parse(Request.Form["from"]);
            DateTime to = DateTime.Parse(Request.Form["to"]);
            string name = Request.Form["name"];
            string brackets = Request.Form["brackets"];
            string code = Request.Form["code"];
            int parent = int.Parse(Request.Form["parent"]);
            bool autofit = bool.Parse(Request.Form["autofit"]);
            bool addall = bool.Parse(Request.Form["addall"]);
            bool isLocal = bool.Parse(Request.Form["islocal"]);

            // AddNewCode returns the new code id, and a value of 0 or less is treated as failure.
            int newID = telephoneCodesManager.AddNewCode(parent, name, brackets, code, from, to, autofit, addall, isLocal);

            if (newID > 0)
            {
                LogHelper.WriteStatus(User, this, "Added a new code - " + code + ".");
            }

            // r reports success by newID > 0. GetCodeInfoNative is called with newID even when the
            // add failed, and the log line is only written on success.
            return Json(new { r = newID > 0, Code = telephoneCodesManager.GetCodeInfoNative(newID) });
        }


        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/Delete")]
        [HttpPost]
        public IActionResult DeleteCode(string IDs)
        {
            bool result = false;
            // Any exception from DeleteCode is caught here and turned into r = false plus a status
            // log entry, so the client gets a JSON answer and no error response.
            try
            {
                telephoneCodesManager.DeleteCode(IDs);
                LogHelper.WriteStatus(User, this, "Telephone codes and subcodes (id: " + IDs + ") removed.");
                result = true;
            }
            catch (Exception)
            {
                LogHelper.WriteStatus(User, this, "Telephone codes and subcodes cannot be removed (a lot of codes).");
                result = false;
            }

            return Json(new { r = result });
        }


        [Route("TelephoneCodes/Get/{ID:int}")]
        [HttpPost]
        public IActionResult GetCode(int ID)
        {
            return Json(new { r = true, e = telephoneCodesManager.GetCodeInfo(ID) });
        }



        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/Save")]
        [HttpPost]
        public IActionResult SaveCode()
        {
            // Same strict parsing as AddCode, except that an existing id replaces the parent and
            // there is no autofit flag.
            DateTime from = DateTime.Parse(Request.Form["from"]);
            DateTime to = DateTime.Parse(Request.Form["to"]);
            string name = Request.Form["name"];
            string brackets = Request.Form["brackets"];
            string code = Request.Form["code"];
            int id = int.Parse(Request.Form["id"]);
            bool addall = bool.Parse(Request.Form["addall"]);
            bool isLocal = bool.Parse(Request.Form["islocal"]);

            var result = telephoneCodesManager.UpdateCode(id, name, brackets, code, from, to, addall, isLocal);

            // Only the Recreated and Updated outcomes count as a change and get logged. Every
            // outcome, including the others, is still sent back as t so the client can tell them
            // apart.
            bool hasChanges = result == TelephoneCodesUpdateResult.Recreated || result == TelephoneCodesUpdateResult.Updated;
            if (hasChanges)
            {
                LogHelper.WriteStatus(User, this, string.Format("Code (id: {0}) updated.", id));
            }

            return Json(new { r = hasChanges, t = result });
        }



        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/MultiSave")]
        [HttpPost]
        public IActionResult SaveCodes(string IDs)
        {
            // Unlike SaveCode, the dates here use TryParse, so an empty or unparsable value
            // becomes DateTime.MinValue instead of throwing. Name and brackets are passed as
            // posted, which may be null.
            DateTime.TryParse(Request.Form["from"], out DateTime from);
            DateTime.TryParse(Request.Form["to"], out DateTime to);

            string name = Request.Form["name"];
            string brackets = Request.Form["brackets"];
            bool addall = bool.Parse(Request.Form["addall"]);

            // Applies the shared fields to every id in IDs. The response is always r = true and
            // the log entry is written unconditionally.
            telephoneCodesManager.UpdateCode(IDs, name, brackets, from, to, addall);

            LogHelper.WriteStatus(User, this, "Codes (id: " + IDs + ") updated.");

            return Json(new { r = true });
        }



        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/ModeCodes")]
        [HttpPost]
        public IActionResult ModeCodes(string Parent, string IDs)
        {
            // Parent and IDs are passed as posted strings. Only a true result from MoveCodes is
            // logged, and that result is also the response flag.
            bool result = telephoneCodesManager.MoveCodes(Parent, IDs);

            if (result)
            {
                LogHelper.WriteStatus(User, this, "Codes (id: " + IDs + ") moved to parent id: " + Parent + ".");
            }

            return Json(new { r = result });
        }

        #region import


        [ServiceFilter(typeof(LicenseNonTrial))]
        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/Upload")]
        [HttpPost]
        [RequestSizeLimit(100_000_000_000_000_000)]
        public async Task<IActionResult> Upload()
        {
            try
            {
                // Only the first uploaded file is used.
                var file = Request.Form.Files[0];
                if (file == null)
                {
                    return Json(new { r = false, m = "File not loaded." });
                }

                // The temp path is saved in session before the copy, so later import steps read
                // whatever path this request last stored, even if the copy then fails.
                var path = TempPathManager.GetTempFileName();

                HttpContext.Session.SetStringV(TELEPHONES_PATH_KEY, path);

                using (var stream = new FileStream(path, FileMode.Create))
                {
                    await file.CopyToAsync(stream);
                }

                return Json(new { r = true });
            }
            catch (Exception e)
            {
                // Any failure during upload is reported as r = false with the exception message,
                // not as an error response.
                return Json(new { r = false, m = e.Message ?? "" });
            }
        }

        [Route("TelephoneCodes/GetContries")]
        [HttpPost]
        public IActionResult GetContries()
        {
            string webCulture = string.Empty;

            // WebCulture is read from the properties table inside a connection that is disposed
            // right after the read. It is used as the locale for country names.
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                webCulture = DAL.Properties.GetProperty(connection, "WebCulture");
            }
            // Countries come from the file whose path is in session. A null list gives r = false,
            // which covers the case where GetCountries returns nothing for that path.
            List<KeyValuePair<string, string>> contries = importFromFileManager.GetCountries(HttpContext.Session.GetStringV(TELEPHONES_PATH_KEY), webCulture);
            return Json(new { r = contries != null, l = contries });
        }


        [ServiceFilter(typeof(LicenseNonTrial))]
        [Route("TelephoneCodes/LoadOnlineCodes")]
        [HttpPost]
        public IActionResult LoadOnlineCodes()
        {
            string msg = string.Empty;
            string path = string.Empty;
            bool result = false;
            try
            {
                // The second argument to GetFile is passed as true. A download exception is caught
                // and its message is returned as m.
                path = fileDownloaderManager.GetFile(TariscopeSettings.Links.TelephoneCodesBase, true);
            }
            catch (Exception e)
            {
                msg = e.Message;
            }

            // Success is judged only by the file existing. If GetFile threw, path is still empty,
            // File.Exists returns false and the session path stays unchanged.
            if (System.IO.File.Exists(path))
            {
                result = true;
                HttpContext.Session.SetStringV(TELEPHONES_PATH_KEY, path);
            }

            return Json(new { r = result, m = msg });
        }



        [Authorize(Roles = "admin")]
        [Route("TelephoneCodes/StartImportFromFile")]
        [HttpPost]
        public IActionResult StartImportFromFile()
        {
            // The import options come from the form as strict booleans plus CC, a comma-separated
            // country list. For example, "a,b" becomes two entries, and an empty string becomes
            // one empty entry.
            bool includeProviders = bool.Parse(Request.Form["IncludeProviders"]);
            bool includeContryName = bool.Parse(Request.Form["IncludeContryName"]);
            bool selectAllcountries = bool.Parse(Request.Form["SelectAllcountries"]);
            string cc = Request.Form["CC"];

            string locale = string.Empty;
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                locale = DAL.Properties.GetProperty(connection, "WebCulture");
            }


            // The handlers are attached before Start, so every Processing and Completed event of
            // this run updates StoreBuffer.
            importFromFileManager.Processing += ImportFromFileManagerProcessing;
            importFromFileManager.Completed += ImportFromFileManagerCompleted;
            // File is the path stored in session by Upload or LoadOnlineCodes, and Locale is the
            // WebCulture value read above.
            importFromFileManager.SetSettings(new ImportFromFileOptions()
            {
                AllCountries = selectAllcountries,
                DeleteAfterProcess = true,
                File = HttpContext.Session.GetStringV(TELEPHONES_PATH_KEY),
                IncludeCountryNamesInCode = includeContryName,
                IncludeProviders = includeProviders,
                Locale = locale,
                Countries = cc.Split(',').ToList()
            });

            // StoreBuffer is static, so this reset replaces the state from any previous import. It
            // happens before Start, so values the handlers write during the run are not
            // overwritten by the reset.
            ImportFromFileManager.StoreBuffer = new Dictionary<string, object>()
            {
                { IS_COMPLETED_KEY, false },
                { IS_COMPLETED_RESULT_KEY, false },
                { IS_COMPLETED_MESSAGE_KEY, string.Empty },
                { IMPORT_CURRENT_COUNTRY_KEY, string.Empty },
                { TOTAL_COUNTRIES, 0 },
                { IMPORTED_COUNTRIES, 0 },
            };
            importFromFileManager.Start();

            return Json(new { r = true });
        }




        [Route("TelephoneCodes/GetImportProcess")]
        [HttpPost]
        public IActionResult GetImportProcess()
        {
            // Returns a snapshot of the static buffer: p is the completed flag, p1 the success
            // flag, p2 the message, p3 the current country, p4 the imported count and p5 the
            // total. For example, after a Processing event with Count 3 and Total 10, p4 is 3 and
            // p5 is 10.
            return Json(new
            {
                r = true,
                p = ImportFromFileManager.StoreBuffer[IS_COMPLETED_KEY],
                p1 = ImportFromFileManager.StoreBuffer[IS_COMPLETED_RESULT_KEY],
                p2 = ImportFromFileManager.StoreBuffer[IS_COMPLETED_MESSAGE_KEY],
                p3 = ImportFromFileManager.StoreBuffer[IMPORT_CURRENT_COUNTRY_KEY],
                p4 = ImportFromFileManager.StoreBuffer[IMPORTED_COUNTRIES],
                p5 = ImportFromFileManager.StoreBuffer[TOTAL_COUNTRIES],
            });
        }

        /// <summary>
        /// Runs when the import finishes. It sets the completed flag that pollers wait for and
        /// records the success flag and the message.
        /// </summary>
        private void ImportFromFileManagerCompleted(ImportFromFileCompleteEventArgs args)
        {
            ImportFromFileManager.StoreBuffer[IS_COMPLETED_KEY] = true;
            ImportFromFileManager.StoreBuffer[IS_COMPLETED_RESULT_KEY] = args.IsSuccess;
            ImportFromFileManager.StoreBuffer[IS_COMPLETED_MESSAGE_KEY] = args.Message;
        }

        /// <summary>
        /// Runs per processed country. It overwrites the current country and both counters, so the
        /// buffer always holds only the latest progress values.
        /// </summary>
        private void ImportFromFileManagerProcessing(ImportFromFileEventArg arg)
        {
            ImportFromFileManager.StoreBuffer[IMPORT_CURRENT_COUNTRY_KEY] = arg.Country;
            ImportFromFileManager.StoreBuffer[TOTAL_COUNTRIES] = arg.Total;
            ImportFromFileManager.StoreBuffer[IMPORTED_COUNTRIES] = arg.Count;
        }
        #endregion

    }
}
