/*
 * Serves the signed-in subscriber's personal area: it shows and edits the profile, replaces the
 * avatar, changes the rate plan, and returns partial tables of extensions, services and plan
 * history. Each action takes the current user from the base controller's User, loads the
 * subscriber through the two managers, and opens its own SQL connection from TariscopeSettings for
 * the data-access classes that need one. A rate change is gated on both the GET and the POST,
 * which each recompute the lock interval from the latest plan-history date. The POST also checks
 * the requested plan against RatePlanScheme before it schedules the plan and, when a fee service
 * is configured, charges for it.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Settings.Enums;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Managers = QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using Licenses = QuataRo.Tariscope.WebAdministration.License.Services;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
  /// <summary>
  /// Each action works only on the record of the current User.ID, so a subscriber can never read or
  /// change another subscriber's data through these routes.
  /// </summary>
  public class PersonalAreaDataController : BasePersonalAreaController
  {
    private readonly AbonentUsersManager abonentUsersManager;
    private readonly Managers.Nodes.SubscribersManager subscribersManager;
    private readonly Licenses.LicenseService licenseService;

    /// <summary>
    /// The three managers and the license service are injected, and the context accessor is passed
    /// to the base controller, which supplies User.
    /// </summary>
    public PersonalAreaDataController(AbonentUsersManager abonentUsersManager, Managers.Nodes.SubscribersManager subscribersManager, Licenses.LicenseService licenseService, IHttpContextAccessor contextAccessor) : base(contextAccessor)
    {
      this.abonentUsersManager = abonentUsersManager;
      this.subscribersManager = subscribersManager;
      this.licenseService = licenseService;
    }

    /// <summary>
    /// Builds the read-only profile page from the session user and the database subscriber, then
    /// adds contacts, the address, the rate settings and the plan list used by the view.
    /// </summary>
    [NotFound("EnableProfile")]
    [Route("PersonalArea/PersonalData/Profile")]    
    public async Task<IActionResult> Index()
    {
      // When the stored avatar is blank, the built-in default image is used, so the view always
      // gets a Base64 string.
      AbonentPersonalDataModel model = new AbonentPersonalDataModel 
                                            { 
                                              AvatarBase64 = string.IsNullOrWhiteSpace(User.AvatarBase64) ? Resource.UserDefaultAvatarBase64 : User.AvatarBase64,
                                              Email = User.Email,
                                              Name = User.Name,
                                              ID = User.ID
                                            };

      var abonent= abonentUsersManager.GetDatabaseAbonent(model.ID);

      // Only an AbonentType of 1 marks a firm, and any other value is shown as a private person.
      model.IsFirm = abonent.AbonentType == 0x01;
      model.PersonalCode = abonent.PersonalCode;
      model.Code = abonent.Code;
      model.AccountID = abonent.GetAccountId;
      model.TaxCode = abonent.TaxCode;
      model.ContractID = abonent.ContractID;
      model.ContractDate = abonent.ContractDate;
      model.ConnectionDate = abonent.ConnectDate;
      model.Contacts = subscribersManager.LoadContacts(User.ID).Select(x => x.Value).ToList();

      // The connection lives only for the address lookup and is disposed right after it.
      using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
      {
        model.Address = abonent.GetAddress(connection);
      }

      // UpdateRateSettings returns the model, and the local variable is replaced with that return
      // value, so its changes reach the view.
      model = abonentUsersManager.UpdateRateSettings(model);
      
      ViewBag.Plans = subscribersManager.GetRatePlans2(false);
      ViewBag.IsProvider = await licenseService.IsProvider();

      return View(model);
    }

    /// <summary>
    /// Prefills the edit form, and fields with no stored address become empty strings rather than
    /// null.
    /// </summary>
    [NotFound("EditPersonalData")]
    [Route("PersonalArea/PersonalData/Profile/Edit")]
    public IActionResult Edit()
    {
      AbonentEditDataModel model = new AbonentEditDataModel 
                                        { 
                                          Name = User.Name,
                                          ID = User.ID
                                        };

      var abonent = abonentUsersManager.GetDatabaseAbonent(model.ID);
      model.IsFirm = abonent.AbonentType == 0x01;

      Address address = null;
      using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
      {
        // First may return null when the user has no address row, which the null-conditional reads
        // below allow for.
        address = Addresses.Instance(connection).First(User.ID);
      }

      model.City = address?.City ?? "";
      model.Area = address?.Area ?? "";
      model.Street = address?.Street ?? "";
      model.Building = address?.Building ?? "";
      model.Floor = address?.FloorNumber ?? "";
      model.Zip = address?.ZipCode ?? "";
      model.House = address?.House ?? "";
      model.Flat = address?.Flat ?? "";
      model.PersonalCode = abonent.PersonalCode;
      model.Code = abonent.Code;
      model.TaxCode = abonent.TaxCode;
      model.BankAccount = abonent.BankAccount;
      model.BankCode = abonent.BankMFO;
      model.Contacts = subscribersManager.LoadContacts(User.ID).Select(x => x.Value).ToList();
      // The contacts travel to the form as one comma-joined string, and the POST splits it on
      // commas and drops empty entries.
      model.ContactsStr = String.Join(",", model.Contacts);

      // Set to empty so the shared view always has an error value, including on the first load.
      ViewBag.ErrorText = "";

      return View("PersonalDataEdit", model);
    }

    /// <summary>
    /// A password change runs only when the current password is supplied. If it fails, the form is
    /// shown again with the error and no profile data is saved.
    /// </summary>
    [NotFound("EditPersonalData")]
    [Route("PersonalArea/PersonalData/Profile/Edit")]
    [HttpPost]
    public IActionResult Edit(AbonentEditDataModel model)
    {
      if (!String.IsNullOrWhiteSpace(model.CurrentPassword)){
        var result = abonentUsersManager.UpdatePassword(model);

        if (!result.IsSuccess)
        {
          // The form posts only ContactsStr, so the list is rebuilt for the view to redraw the
          // contacts.
          model.Contacts = (model.ContactsStr ?? "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries).ToList();
          ViewBag.ErrorText = result.Message;

          return View("PersonalDataEdit", model);
        }
      }

      // The subscriber fields are saved first and the contacts are replaced afterwards, from the
      // split string. Then the action logs and redirects to the profile page.
      abonentUsersManager.UpdateAbonent(model);
      abonentUsersManager.UpdateContacts(User.ID, (model.ContactsStr ?? "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries).ToList());
      LogHelper.WriteStatus(User, this, "Updated the personal data.");

      return RedirectToAction("Index");
    }

    /// <summary>
    /// Shows either the lock notice with its unlock time or the plans the current plan may switch
    /// to, together with their descriptions, services and the change fee.
    /// </summary>
    [NotFound("UpdateRatePlan")]
    [Route("PersonalArea/PersonalData/Profile/Rate/Edit")]
    public IActionResult EditRate()
    {
      Dictionary<int, string> plans = new Dictionary<int, string>();
      Dictionary<int, string> descs = new Dictionary<int, string>();
      Dictionary<int, string> services = new Dictionary<int, string>();

      using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
      {
        var planHistory = PlanHistory.Instance(connection);
        var planes = new Planes(connection);
        var planServices = new PlaneServices(connection);

        DateTime dt;

        // Max throws on an empty history, and the catch then uses 1900-01-01, so a user with no
        // plan changes is never locked.
        try
        {
          dt = planHistory.Load(User.ID, true).Max(x => x.FromDate);
        }
        catch
        {
          dt = new DateTime(1900, 1, 1);
        }

        bool isLock = false;
        // This default is overwritten in the unlocked branch, which is the only branch that reads
        // it.
        int UserPlanId = 1; // Default 

        // Locked while less than the chosen interval has passed since the last change. For
        // example, with Week and a change 3 days ago, 3 < 7 locks the form. Any other interval
        // value leaves it unlocked.
        switch (PASettings.Instance.RateUpdateInterval)
        {
          case RateUpdateInterval.Day:
            if ((DateTime.Now - dt).TotalDays < 1)
            {
              isLock = true;
            }
            break;
          case RateUpdateInterval.Week:
            if ((DateTime.Now - dt).TotalDays < 7)
            {
              isLock = true;
            }
            break;
          case RateUpdateInterval.Month:
            // Month is measured in average months of 30.4375 days, so 20 days gives about 0.66 and
            // stays locked.
            if ((DateTime.Now - dt).TotalDays / 30.4375 < 1)
            {
              isLock = true;
            }
            break;
        }

        ViewBag.IsLock = isLock;

        if (isLock)
        {
          // Month adds one calendar month here. A change on 31 January therefore unlocks on the
          // last day of February.
          DateTime unlockDate = DateTime.MaxValue;

          switch (PASettings.Instance.RateUpdateInterval)
          {
            case RateUpdateInterval.Day:
              unlockDate = dt.AddDays(1);
              break;
            case RateUpdateInterval.Week:
              unlockDate = dt.AddDays(7);
              break;
            case RateUpdateInterval.Month:
              unlockDate = dt.AddMonths(1);
              break;

          }

          ViewBag.UnlockDate = unlockDate.ToShortDateString() + " " + unlockDate.ToShortTimeString();
        }
        else
        {
          // The current plan is read for the present moment, so a change scheduled for a later
          // date does not count yet.
          UserPlanId = planHistory.GetPlanForDate(User.ID, DateTime.Now, true);

          var nPlanes = planes.Load();

          foreach (var plane in nPlanes)
          {
            // A plan is offered only if it differs from the current one and the scheme lists it
            // under the current plan's ID. If the current plan is missing from the scheme, nothing
            // is offered.
            if (plane.ID != UserPlanId && PASettings.Instance.RatePlanScheme.ContainsKey(UserPlanId) && PASettings.Instance.RatePlanScheme[UserPlanId].Contains(plane.ID))
            {
              plans.Add(plane.ID, plane.Name);
              descs.Add(plane.ID, String.IsNullOrWhiteSpace(plane.Description) ? Resource.NoDescription : plane.Description);
              services.Add(plane.ID, String.Join(", ", planServices.Load(plane.ID).Select(x => x.ServiceName)));

              // A plan with no services gets the placeholder text instead of an empty string.
              if (String.IsNullOrWhiteSpace(services[plane.ID]))
              {
                services[plane.ID] = Resource.NoRateServices;
              }
            }
          }

          if (plans.Count == 0)
          {
            // No available plans for this user
            return View("RatePlanNoAvailable");
          }

          // Shows "-" when the current plan ID is not among the loaded plans.
          ViewBag.CurrentRateName = nPlanes.FirstOrDefault(x => x.ID == UserPlanId)?.Name ?? "-";
          ViewBag.PlanNames = plans;
          ViewBag.PlanDescriptions = descs;
          ViewBag.PlanServices = services;

          if (PASettings.Instance.UpdateRateServiceID > 0)
          {
            var currencies = CurrencyNames.Instance(connection);
            var dbServices = QuataRo.Tariscope.DAL.Services.Instance(connection);

            try
            {
              // The fee is shown with two decimals in the main currency. If the fee lookup throws,
              // 0.00 is shown instead.
              ViewBag.ChangeCost = $"{Resource.ServiceForRateChange} - {dbServices.GetFeeAmount(PASettings.Instance.UpdateRateServiceID, DateTime.Now):F2} {currencies.GetMainCurrencyName()}";
            }
            catch (Exception)
            {
              ViewBag.ChangeCost = $"{Resource.ServiceForRateChange} - 0.00 {currencies.GetMainCurrencyName()}";
            }
          }
          else
          {
            // With no fee service configured, the change is shown as free.
            ViewBag.ChangeCost = $"{Resource.ServiceForRateChange} - 0.00 {Resource.FreeChanging}";
          }
        }
      }

      return View("RatePlanEdit", new AbonentRateEditModel());
    }

    /// <summary>
    /// Checks the lock and the allowed transition again on the server instead of trusting the form,
    /// and answers NotFound when either check fails.
    /// </summary>
    [NotFound("UpdateRatePlan")]
    [Route("PersonalArea/PersonalData/Profile/Rate/Edit")]
    [HttpPost]
    public IActionResult EditRate(AbonentRateEditModel model)
    {
      bool isLock = false;

      using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
      {
        var planHistory = PlanHistory.Instance(connection);

        DateTime dt;

        try
        {
          dt = planHistory.Load(User.ID, true).Max(x => x.FromDate);
        }
        catch
        {
          dt = new DateTime(1900, 1, 1);
        }

        switch (PASettings.Instance.RateUpdateInterval)
        {
          case RateUpdateInterval.Day:           
            if ((DateTime.Now - dt).TotalDays < 1)
            {
              isLock = true;
            }
            break;
          case RateUpdateInterval.Week:           
            if ((DateTime.Now - dt).TotalDays < 7)
            {
              isLock = true;
            }
            break;
          case RateUpdateInterval.Month:
            // Days counts whole days only, so 30 days and 20 hours counts as 30, and 30 / 30.4375
            // < 1 keeps it locked.
            if ((DateTime.Now.Subtract(dt)).Days / 30.4375 < 1)
            {
              isLock = true;
            }
            break;
        }

        if (isLock)
        {
          return NotFound();
        }

        int userPlanId = planHistory.GetPlanForDate(User.ID, DateTime.Now, true);

        // Rejects a request for the current plan, or for any plan the scheme does not allow from
        // the current one.
        if (model.NewRateID == userPlanId || !PASettings.Instance.RatePlanScheme.ContainsKey(userPlanId) || !PASettings.Instance.RatePlanScheme[userPlanId].Contains(model.NewRateID))
        {
          return NotFound();
        }

        // The new plan starts on a future date at midnight, chosen by the activation setting. The
        // default case covers every setting other than NextWeek and NextMonth.
        DateTime ud = DateTime.Now;

        switch (PASettings.Instance.RateUpdateActivation)
        {
          case RateUpdate.NextWeek:

            var calendar = ud.AddDays(7);
            // Counts the days back to Monday, because DayOfWeek puts Sunday at 0. A Wednesday
            // gives (7+2)%7 = 2 and a Sunday gives 6, so the result is the Monday of the week that
            // contains today plus 7 days.
            int diff = (7 + ((int)calendar.DayOfWeek - 1)) % 7;

            var dtt1 = calendar.AddDays(-1 * diff).Date;
            ud = new DateTime(dtt1.Year, dtt1.Month, dtt1.Day);

            break;
          case RateUpdate.NextMonth:

            // Goes to the first of the next month. From 31 January, AddMonths gives the end of
            // February, and the code then moves to 1 February.
            var dtt = ud.AddMonths(1);
            ud = new DateTime(dtt.Year, dtt.Month, 1);

            break;
          default:

            // Tomorrow at 00:00.
            var d = ud.AddDays(1);
            ud = new DateTime(d.Year, d.Month, d.Day);

            break;
        }

        // The plan-history entry is written before the fee is charged, and the new plan starts at
        // ud.
        planHistory.Add(User.ID, model.NewRateID, ud, true);
        LogHelper.WriteStatus(User, this, $"Updated the rate plan to plan id: {model.NewRateID}");

        if (PASettings.Instance.UpdateRateServiceID > 0)
        {
          var accounts = new Accounts(connection);
          var dbServices = QuataRo.Tariscope.DAL.Services.Instance(connection);

          // The charge is dated now, even though the plan only takes effect at ud.
          accounts.AddCustomService(User.ID, DateTime.Now, PASettings.Instance.UpdateRateServiceID, dbServices.GetFeeAmount(PASettings.Instance.UpdateRateServiceID, DateTime.Now), 1, Resource.RateChangePaidDescription, null);
        }

        // Passes the activation date and time to the result view.
        ViewBag.DT = $"{ud.ToShortDateString()} {ud.ToShortTimeString()}";
      }

      return View("RatePlanEditResult");
    }

    /// <summary>
    /// Reads the first uploaded file, stores it as Base64 and returns the string so the page can
    /// show it without reloading. If the request has no files, Files[0] throws, and the catch
    /// returns success=false with the exception message.
    /// </summary>
    [NotFound("EditPersonalData")]
    [Route("PersonalArea/PersonalData/Profile/Avatar")]
    [HttpPost]
    public IActionResult UpdateAvatar()
    {
      try
      {
        var file = Request.Form.Files[0];
        
        if (file == null)
          return Json(new { success = false, message = "file not loaded" });

        using (var ms = new MemoryStream())
        {
          file.CopyTo(ms);
          var fileBytes = ms.ToArray();
          
          // Base64 makes the stored text about 4/3 the size of the file, so a 30 KB image becomes
          // roughly 40 KB of text.
          string s = Convert.ToBase64String(fileBytes);

          abonentUsersManager.UpdateAvatar(User.ID, s);

          LogHelper.WriteStatus(User, this, "Updated the avatar");

          return Json(new { success = true, image = s });
        }
      }
      catch (Exception ex)
      {
        return Json(new { success = false, message = ex.Message ?? "" });
      }
    }

    /// <summary>
    /// Adds an entry under key 0 with the CallType_NV label to the plan names, so the table can
    /// label extensions whose plan ID is 0.
    /// </summary>
    [NotFound("EnableProfile")]
    [Route("PersonalArea/PersonalData/Profile/DNs")]
    public IActionResult DNs()
    {
      var plans = subscribersManager.GetRatePlans2(false);
      plans.Add(0, Resource.CallType_NV);
      ViewBag.Plans = plans;

      return PartialView("DNsTable", subscribersManager.LoadExtensions(User.ID, true));
    }

    /// <summary>
    /// Available only under a provider license and answers NotFound otherwise. It uses the shared
    /// subscriber services table view along with the user's DNs.
    /// </summary>
    [NotFound("EnableProfile")]
    [Route("PersonalArea/PersonalData/Profile/Services")]
    [HttpGet]
    public async Task<IActionResult> GetServices()
    {
      var isProv = await licenseService.IsProvider();

      if (!isProv)
      {
        return NotFound();
      }
      ViewBag.DNIS = subscribersManager.GetDNs(User.ID);

      return PartialView("~/Views/Subscribers/Tables/AbonentServicesTable.cshtml", subscribersManager.GetServices(User.ID));
    }

    /// <summary>
    /// Uses GetRatePlans here rather than GetRatePlans2 to supply the plan names for the history
    /// rows.
    /// </summary>
    [NotFound("EnableProfile")]
    [Route("PersonalArea/PersonalData/Profile/RateHistory")]
    public IActionResult RateHistory()
    {
      ViewBag.Plans = subscribersManager.GetRatePlans();

      return PartialView("RatePlanHistoryTable", subscribersManager.LoadPlansHistory(User.ID, true));
    }
  }
}
