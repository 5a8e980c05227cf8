/*
 * Serves the subscriber tree page and the subscriber edit form. The JSON actions return a slice of
 * subscribers with column definitions and address names, and keep the user's sort choice in
 * cookies through subscribersManager. EditAbonent builds the edit partial from departments
 * narrowed to those the signed-in user may see, rate plans, dictionary lists, balance and bank
 * address. Save and SaveMulti receive a JSON map from field names, whose keys keep their literal
 * double quotes, to values; they check rights on the subscribers and on any target department,
 * then pass the map to subscribersManager.Save. The remaining actions disconnect a subscriber,
 * generate passwords, switch public status and assign or replace rate plans for the subscribers of
 * a node.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
        #region JSON

        [Route("Subscribers/GetAbonents/{id}")]
        [HttpPost]
        public async Task<IActionResult> GetAbonents(int ID, int Skip, int Load)
        {
            // The signed-in Identity user decides which departments the tree may show.
            TariscopeUser user = await userManager.GetUserAsync(User);

            bool admin = await userManager.IsInRoleAsync(user, "admin");
            // Administrators get a null map; other users carry their allowed departments as a JSON
            // map from department ID to flag.
            Dictionary<int, bool> allowedDepartments = admin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? String.Empty);

            // The display source setting comes from a cookie, with "1" when it is absent;
            // int.Parse throws if the cookie holds non-numeric text.
            int shift = int.Parse(subscribersManager.ReadCookie(Request, Response, DISPLAY_SOURCE_KEY, "1"));
            // The remaining saved settings are read here, before the items and columns below are
            // built.
            subscribersManager.ReadCookies(Request, Response);

            // Skip and Load page through the children of node ID, and the column definitions go
            // out with every page.
            return Json(new
            {
                result = true,
                items = subscribersManager.GetAbonentsForTree(ID, Skip, Load, shift, admin, allowedDepartments),
                columns = subscribersManager.GetTableColumns()
            });
        }

        [Route("Subscribers/GetAddressesNames/{ID:int}")]
        [HttpPost]
        public IActionResult GetAddressesNames(int ID)
        {
            return Json(new { result = true, addressesNames = subscribersManager.AddressesNames(ID) });
        }

        [Route("Subscribers/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The saved settings are read first, so SetSort works from the current cookie state
            // before writing the new sort column to the response.
            subscribersManager.ReadCookies(Request, Response);
            subscribersManager.SetSort(Response, colName);

            // A display type of "0", which is also the value when the cookie is missing, is
            // rewritten as "1" whenever a sort is chosen.
            if (subscribersManager.ReadCookie(Request, Response, DISPLAY_TYPE_KEY, "0") == "0")
            {
                subscribersManager.WriteCookie(Response, DISPLAY_TYPE_KEY, "1", null);
            }

            return Json(new { result = true });
        }

        #endregion

        #region actions

        /// <summary>
        /// The LicenseOverflow filter runs before the action and can stop it before any data is
        /// loaded.
        /// </summary>
        [ServiceFilter(typeof(LicenseOverflow))]
        [Route("Subscribers/EditAbonent/{ID:int}")]
        [HttpGet]
        public async Task<IActionResult> EditAbonent(int ID)
        {
            ViewBag.IsProvider = await licenseService.IsProvider();

            TariscopeUser user = await userManager.GetUserAsync(User);

            bool admin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowedDepartments = admin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? String.Empty);

            // The allowed-department map is expanded into a flat ID list by
            // GetAllAllowedDepartments; administrators skip this and see every department of the
            // node.
            List<int> allAllowed = admin ? null : AccountsSummaryManager.GetAllAllowedDepartments(allowedDepartments);
            int nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);
            if (admin)
            {
                ViewBag.Departments = subscribersManager.GetDepartments(nodeID);
            }
            else
            {
                // Non-admin users see only departments whose key is in allAllowed, rebuilt into a
                // dictionary with the same keys and values.
                ViewBag.Departments = subscribersManager.GetDepartments(nodeID).Where(item => allAllowed.Contains(item.Key)).ToDictionary(x => x.Key, y => y.Value);
            }

            ViewBag.Plans = subscribersManager.GetRatePlans();

            QuataRo.Tariscope.WebAdministration.Managers.DictionaryManager dm = new QuataRo.Tariscope.WebAdministration.Managers.DictionaryManager();
            // The dictionaries must be loaded before GetValues reads the privilege and discount
            // lists below.
            dm.LoadDictionaries();

            ViewBag.Privilege = dm.GetValues("privilegesinfo").Select(item => item.Value);

            ViewBag.Discount = dm.GetValues("privilegesdiscount").Select(item => item.Value);

            ViewBag.Restr = subscribersManager.GetRestrictions();

            // GetAbonentAccountState returns a pair: Item1 is the balance and Item2 the last
            // payment.
            var stateBalance = subscribersManager.GetAbonentAccountState(ID);
            ViewBag.Balance = stateBalance.Item1;
            ViewBag.LastPay = stateBalance.Item2;

            ViewBag.ActiveOnlyServices = subscribersManager.ServicesGetActiveOnlyProperty();
            ViewBag.AddressesNames = subscribersManager.AddressesNames(ID);

            var bankAddress = subscribersManager.GetBankAddress(ID);
            // Null parts become empty and the joined text is trimmed: Street "Main", House "5",
            // Flat "12" and the rest null give "Main 5 - 12"; with every part null only "-" is
            // left, and no address at all gives an empty string.
            ViewBag.BankAddress = bankAddress != null ? $"{bankAddress.Street ?? String.Empty} {bankAddress.House ?? String.Empty} - {bankAddress.Flat ?? String.Empty} {bankAddress.Area ?? String.Empty} {bankAddress.City ?? String.Empty} {bankAddress.ZipCode ?? String.Empty}".Trim() : String.Empty;

            return PartialView("EditAbonent", subscribersManager.GetAbonent(ID));
        }

        [Route("Subscribers/ManagePublic/{DepratmentID:int}")]
        [HttpPost]
        public IActionResult ManagePublic(int DepratmentID, bool State)
        {
            // Rights on the department are checked before any change; otherwise the response is
            // 403 and nothing is written.
            if (!CanManageDepartment(DepratmentID)) return StatusCode(403);
            subscribersManager.UpdatePublic(DepratmentID, State);

            LogHelper.WriteStatus(User, this, $"Updated the public status for all abonents in the department (id: {DepratmentID})");

            return Json(new { result = true });
        }

        [Route("Subscribers/GeneratePassword")]
        [HttpPost]
        public async Task<IActionResult> GeneratePassword(string Ids, bool IsDepartment)
        {
            // With IsDepartment, Ids is a single department ID and int.Parse throws on anything
            // else; otherwise it is a list turned into IDs by IDsToList, and every subscriber in
            // it must be manageable.
            if (!(IsDepartment ? CanManageDepartment(int.Parse(Ids)) : CanManageAbonents(subscribersManager.IDsToList(Ids)))) return StatusCode(403);
            // The number of subscribers whose password changed feeds both the log line and the
            // localized message.
            int passwordChangedAbonentCount = IsDepartment ? await subscribersManager.GeneratePasswordAndSend(int.Parse(Ids)) : await subscribersManager.GeneratePasswordAndSend(subscribersManager.IDsToList(Ids));

            LogHelper.WriteStatus(User, this, $"Generated and sended the {passwordChangedAbonentCount} passwords for the abonents");

            return Json(new { result = true, text = string.Format(Resource.PasswordGeneratingResult, passwordChangedAbonentCount) });
        }

        [Route("Subscribers/Save/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> Save(int ID, string fields)
        {
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            // Dates in the JSON are parsed with the current culture's short date and short time
            // patterns joined by a space, for example "M/d/yyyy h:mm tt" under en-US.
            Dictionary<string, object> Fields = JsonConvert.DeserializeObject<Dictionary<string, object>>(fields, new JsonSerializerSettings()
            {
                DateFormatString = String.Concat(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, " ", CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern)
            });
            // Keys arrive wrapped in double quotes, so the quotes are stripped before comparing
            // with the department field; a move into any department the user may not manage
            // rejects the whole request.
            if (Fields.Any(x => x.Key.Replace("\"", "") == Abonents.DepartmentIDField && !CanManageDepartment(Convert.ToInt32(x.Value)))) return StatusCode(403);

            List<string> Errors = new List<string>();

            // An e-mail already used by an Identity user, not free among subscribers, or malformed
            // is removed from the map with an error, while the other fields are still saved.
            if (Fields.ContainsKey("\"email\""))
            {
                var oldUser = await userManager.FindByEmailAsync(Fields["\"email\""].ToString());
                var assignedLogin = subscribersManager.EmailIsFree(ID, Fields["\"email\""].ToString());
                if (!assignedLogin || oldUser != null)
                {
                    Fields.Remove("\"email\"");
                    Errors.Add($"{Resource.Email} - {Resource.EmailAlreadyExists}");
                }
                else if (!AccountController.IsValidEmail(Fields["\"email\""].ToString()))
                {
                    Fields.Remove("\"email\"");
                    Errors.Add($"{Resource.Email} - {Resource.IncorrectEmail}");
                }
            }

            // A password of three or more characters is replaced by its hash before saving, and a
            // second hash is added under PasswordMVC; a shorter one is dropped with an error.
            if (Fields.ContainsKey("\"Password\""))
            {
                string password = Fields["\"Password\""].ToString();
                if (password.Length >= 3)
                {
                    Fields["\"Password\""] = Abonents.GetPasswordHashString(password);
                    Fields.Add("\"PasswordMVC\"", Abonents.GetPasswordHashStringMVC(password));
                }
                else
                {
                    Fields.Remove("\"Password\"");
                    Errors.Add($"{Resource.Password} - {Resource.PasswordMinLenght}");
                }
            }

            // Save runs even when Errors is not empty, with the rejected fields already removed,
            // so the client can get result false while other fields did change.
            subscribersManager.Save(ID, Fields);

            LogHelper.WriteStatus(User, this, $"Abonent (id: {ID}) fields was updating ({String.Join(",", Fields.Keys)}).");

            return Json(new { result = (Errors.Count == 0), errors = Errors });
        }

        [Route("Subscribers/Disconnect/{ID:int}")]
        [HttpPost]
        public IActionResult Disconnect(int ID)
        {
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            // Only the second date argument of SaveDates gets a value, the server's local time
            // minus 30 seconds; the other date arguments are null.
            subscribersManager.SaveDates(ID, null, DateTime.Now.AddSeconds(-30), null, null);

            LogHelper.WriteStatus(User, this, $"Abonent (id: {ID}) disconnected.");

            return Json(new { result = true });
        }

        #region MULTIEDIT 

        //Сохранение выбранных полей в выбранных абонентов
        [Route("Subscribers/SaveMulti/")]
        [HttpPost]
        public IActionResult SaveMulti(string IDs, string fields)
        {
            // Dates are parsed with the same culture patterns as in Save.
            Dictionary<string, object> Fields = JsonConvert.DeserializeObject<Dictionary<string, object>>(fields, new JsonSerializerSettings()
            {
                DateFormatString = String.Concat(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, " ", CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern)
            });

            List<int> selectedIDs = subscribersManager.IDsToList(IDs);
            // Every selected subscriber must be manageable, and any department change is checked
            // the same way as in Save.
            if (!CanManageAbonents(selectedIDs)) return StatusCode(403);
            if (Fields.Any(x => x.Key.Replace("\"", "") == Abonents.DepartmentIDField && !CanManageDepartment(Convert.ToInt32(x.Value)))) return StatusCode(403);

            #region plan

            // The rate plan is not saved as a field but added to each subscriber's plan history
            // from the AbonentPlaneFrom form date; TryParse leaves 0 on bad input, DateTime.Parse
            // throws when the date is missing, and the key is then removed so Save never sees it.
            if (Fields.ContainsKey("\"AbonentPlaneID\""))
            {
                int.TryParse(Fields["\"AbonentPlaneID\""].ToString(), out int tmpID);
                DateTime tmpDate = DateTime.Parse(Request.Form["AbonentPlaneFrom"]);

                foreach (int ID in selectedIDs)
                {
                    subscribersManager.AddPlanToHistory(ID, tmpID, tmpDate, true);
                }
                Fields.Remove("\"AbonentPlaneID\"");
            }

            #endregion

            // Whatever fields remain are applied unchanged to each subscriber, with one log line
            // per subscriber.
            if (Fields.Count > 0)
            {
                foreach (int tmpId in selectedIDs)
                {
                    subscribersManager.Save(tmpId, Fields);
                    LogHelper.WriteStatus(User, this, $"Abonent (id: {tmpId}) fields was updating ({String.Join(",", Fields.Keys)}).");
                }

            }
            return Json(new { result = true });
        }

        [Route("Subscribers/AddPlanForAll/{NodeID:int}/{PlanID:int}")]
        [HttpPost]
        public IActionResult AddPlanForAll(int NodeID, int PlanID)
        {
            // The start date comes from the "dt" form field and throws if it is missing or
            // malformed.
            DateTime txtAbonentPlaneFrom = DateTime.Parse(Request.Form["dt"]);

            // The same date selects the node's subscribers and starts the new plan; with no
            // subscribers nothing is added and nothing is logged.
            var abonentsID = subscribersManager.GetAllAbonentsInNode(NodeID, txtAbonentPlaneFrom);

            if (abonentsID.Count > 0)
            {
                subscribersManager.AddPlanForAbonents(abonentsID, PlanID, txtAbonentPlaneFrom);

                LogHelper.WriteStatus(User, this, $"Added a new rate plan (id: {PlanID}) for {abonentsID.Count} abonents in the node (id: {NodeID})");
            }

            return Json(new { result = true });
        }

        [Route("Subscribers/ReplaceAllPlanForAll/{NodeID:int}/{PlanID:int}")]
        [HttpPost]
        public IActionResult ReplaceAllPlanForAll(int NodeID, int PlanID)
        {
            // Replacement selects the node's subscribers as of the current server time.
            var abonentsID = subscribersManager.GetAllAbonentsInNode(NodeID, DateTime.Now);

            if (abonentsID.Count > 0)
            {
                subscribersManager.ReplacePlanForAbonents(abonentsID, PlanID);

                LogHelper.WriteStatus(User, this, $"Replaced a rate plan for {abonentsID.Count} abonents in the node (id: {NodeID}) to plan (id: {PlanID})");
            }

            return Json(new { result = true });
        }

        #endregion

        #endregion

    }
}
