/*
 * Lets admins view and change the personal area settings held in the shared PASettings.Instance,
 * and test Active Directory credentials. Both Index actions render that shared instance after
 * LoadSettingsData fills ViewBag with custom categories, monthly services and a plan-to-plan
 * selection grid. The POST replaces the shared instance with the posted model, then writes the
 * result of ToSave, encrypted, to the personal area config path.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.AD;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Settings.Models;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.DAL;
using Microsoft.Data.SqlClient;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [Authorize(Roles = "admin")]
    public class PersonalAreaSettingsController : BaseManagementController
    {
        private readonly CategoriesManager categoriesManager;
        private readonly LicenseService licenseService;

        public PersonalAreaSettingsController(CategoriesManager categoriesManager, LicenseService licenseService)
        {
            this.categoriesManager = categoriesManager;
            this.licenseService = licenseService;
        }

        [Route("PersonalArea/Settings")]
        public IActionResult Index()
        {
            ViewBag.ShowSaved = false;
            LoadSettingsData(PASettings.Instance);
            return View(PASettings.Instance);
        }

        [HttpPost("PersonalArea/Settings")]
        public async Task<IActionResult> Index(PersonalAreaSettings model)
        {
            // EnableAccount comes from the license service, not the form, so any posted value for
            // it is overwritten.
            model.EnableAccount = await licenseService.IsProvider();
            model.CalculateDefaultRoute();
            // The shared instance is replaced before the encrypt and save steps, so it already
            // holds the new settings even if those steps throw.
            PASettings.Instance = model;
            var toSave = model.ToSave();
            toSave.Encrypt();
            TariscopeSettings.Configurations.PersonalAreaConfigPath.Save(toSave);
            LogHelper.WriteStatus(User, this, "Personal Area settings updated.");
            ViewBag.ShowSaved = true;
            LoadSettingsData(PASettings.Instance);
            return View(PASettings.Instance);
        }

        [HttpPost("PersonalArea/Settings/CheckConnection")]
        public IActionResult CheckConnection(string Domain, string Admin, string Password)
        {
            // On failure the message is the resource named "ADCON_" plus the enum value's name, so
            // each failure state needs its own entry and a missing one yields a null message;
            // success sends an empty message.
            var state = ActiveDirectory.Authenticate(Domain, Admin, Password);
            return Json(new
            {
                IsValid = state == AccountAuthenticationResponse.Success,
                Message = state != AccountAuthenticationResponse.Success ? Resources.Resource.ResourceManager.GetString($"ADCON_{state}") : ""
            });
        }

        /// <summary>
        /// Only custom-type categories are offered, and the database connection is disposed when
        /// the using block ends.
        /// </summary>
        [NonAction]
        private void LoadSettingsData(PersonalAreaSettings model)
        {
            ViewBag.Categories = categoriesManager.LoadAllCategories().Where(x => x.Type == (int)CategoryType.Custom);
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // Services with a monthly period become an ID-to-name map; ToDictionary throws if
                // two of them share an ID.
                ViewBag.Services = DAL.Services.Instance(conn).Load(false).Where(x => x.Period == ServicePeriodEnum.EveryMonth).ToDictionary(x => x.ID, y => y.Name);
                var planList = Planes.Instance(conn).LoadDetails().OrderBy(x => x.ID);
                var viewMap = new Dictionary<RatePlanSchemePart, List<RatePlanSchemePart>>();
                // Each plan becomes a row whose list holds every plan except ID 1, marked selected
                // when the model's scheme for the row plan contains it; with plans 1, 2, 3 and
                // scheme {2: [3]}, row 2 lists plans 2 and 3 with only 3 selected, and row 1 lists
                // 2 and 3 unselected.
                foreach (var plan in planList)
                {
                    viewMap.Add(new RatePlanSchemePart()
                    {
                        PlanID = plan.ID,
                        PlanName = plan.Name
                    }, planList.Where(x => x.ID != 1).Select(i => new RatePlanSchemePart()
                    {
                        PlanID = i.ID,
                        PlanName = i.Name,
                        IsSelected = model.RatePlanScheme.ContainsKey(plan.ID) && model.RatePlanScheme[plan.ID].Contains(i.ID)
                    }).ToList());
                }
                ViewBag.PlanScheme = viewMap;
            }
        }
    }
}
