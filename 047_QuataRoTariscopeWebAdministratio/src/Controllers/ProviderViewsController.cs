/*
 * Serves the pages for creating, opening, running and saving provider detalization views. Index
 * and Open both render the shared "View" page, passing the name, owner, group, provider list and a
 * new-or-existing flag through ViewBag. Open and a successful first save also add the view to the
 * current user's history. Load returns the "Table" partial with results computed from the
 * query-bound model. Save either creates or updates a stored view and replies with a JSON success
 * flag.
 */
namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    using Microsoft.AspNetCore.Http;
    using Microsoft.AspNetCore.Mvc;
    using QuataRo.Tariscope.WebAdministration.Controllers.Base;
    using QuataRo.Tariscope.WebAdministration.Filters;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

    /// <summary>
    /// Every action runs behind these three filters. ServiceFilter takes its filter instance from
    /// dependency injection, while TypeFilter builds a new instance and resolves that filter's
    /// constructor arguments from dependency injection.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [ServiceFilter(typeof(LicenseProviderOnly))]
    public class ProviderViewsController : BaseManagementController
    {
        private readonly TariscopeViewsManager tariscopeViewsManager;
        private readonly ProviderViewsManager providerViewsManager;
        private readonly DevicesManager devicesManager;
        private readonly CurrencyRatesManager currencyRatesManager;

        public ProviderViewsController(
              ProviderViewsManager providerViewsManager
            , DevicesManager devicesManager
            , TariscopeViewsManager tariscopeViewsManager
            , CurrencyRatesManager currencyRatesManager)
        {
            this.providerViewsManager = providerViewsManager;
            this.devicesManager = devicesManager;
            this.tariscopeViewsManager = tariscopeViewsManager;
            this.currencyRatesManager = currencyRatesManager;
            // Currency rates are loaded each time the controller is constructed, which in ASP.NET
            // Core is once per request, so Load can read the main currency name.
            currencyRatesManager.LoadCurrencyRates();
        }

        [Route("ProviderViews/New")]
        [HttpGet]
        public IActionResult Index()
        {
            ViewBag.Name = Resources.Resource.View;
            ViewBag.OwnerName = User.Identity.Name;
            // The owner type reaches the page as its integer value, and a new view is always owned
            // by the current user.
            ViewBag.OwnerType = (int)ViewOwnerModel.Your;
            ViewBag.Group = "";
            ViewBag.Providers = devicesManager.GetProviders(null);
            ViewBag.IsNew = true;

            return View("View", new ProviderDetalizationView() { Owner = User.Identity.Name });
        }

        [Route("ProviderViews/Open")]
        [HttpGet]
        public IActionResult Open(string Name, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            ViewBag.Name = Name;
            ViewBag.OwnerName = OwnerName;
            ViewBag.OwnerType = (int)OwnerType;
            // A missing group becomes an empty string, both here and in the history entry below.
            ViewBag.Group = Group ?? "";
            ViewBag.Providers = devicesManager.GetProviders(null);
            ViewBag.IsNew = false;

            ViewModel newHistory = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName ?? User.Identity.Name,
                ViewType = ViewTypeModel.ProviderDetalization,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };

            // The entry is stored under the current user's name with the manager's history size,
            // and the request and response are passed along with it.
            tariscopeViewsManager.AddLast(User.Identity.Name, tariscopeViewsManager.GetHistorySize(), newHistory, Request, Response);

            return View("View", providerViewsManager.Load(Name, OwnerType, OwnerName, Group));
        }

        [Route("ProviderViews/Load")]
        [HttpGet]
        [RequestSizeLimit(100000000000000000)]
        public IActionResult Load([FromQuery] ProviderDetalizationView model)
        {
            ViewBag.Currency = currencyRatesManager.GetMainCurrencyRateName();
            return PartialView("Table", providerViewsManager.GetResult(model));
        }

        [Route("ProviderViews/Save")]
        [HttpPost]
        public IActionResult Save(ProviderDetalizationView model, string OldName, string NewName, ViewOwnerModel OwnerType, string OwnerName, string Group, bool IsNew)
        {
            bool result;
            if (IsNew)
            {
                // Creating a view uses only the model, NewName and OwnerName, so OldName,
                // OwnerType and Group do not affect what is stored.
                result = providerViewsManager.CreateNewView(model, NewName, OwnerName);

                if (result)
                {
                    ViewModel newHistory = new ViewModel()
                    {
                        Name = NewName,
                        OwnerName = OwnerName ?? User.Identity.Name,
                        ViewType = ViewTypeModel.ProviderDetalization,
                        OwnerType = OwnerType,
                        Group = Group ?? ""
                    };

                    // Only a successful creation adds a history entry; an update does not.
                    tariscopeViewsManager.AddLast(User.Identity.Name, tariscopeViewsManager.GetHistorySize(), newHistory, Request, Response);
                    LogHelper.WriteStatus(this, "Create a new providers summary view - " + NewName);
                }
            }
            else
            {
                result = providerViewsManager.UpdateView(model, OldName, NewName, OwnerType, OwnerName, Group);

                if (result)
                {
                    LogHelper.WriteStatus(this, "The providers summary view - " + OldName + " updated and saved to " + NewName);
                }
            }

            // The client gets an object with a single boolean result property, and a failure gives
            // no message beyond false.
            return Json(new { result });
        }
    }
}
