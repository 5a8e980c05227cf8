/*
 * Takes global settings changes from admins and hands them to SettingsManager, and returns the
 * current settings as JSON.
 */
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Authorization;
using QuataRo.Tariscope.WebAdministration.Managers;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Helpers;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    #region Controller implementation
    public class SettingsController : BaseManagementController
    {
        #region Action public methods
        /// <summary>
        /// Only the change action needs the admin role; GetSettings has no role check here. After
        /// the change is applied it is logged, and the fixed result 0 is returned.
        /// </summary>
        [Authorize(Roles = "admin")]
        public JsonResult ChangeUpdateDebits(int valueDebits, int valueTariff, bool valueAuotAssign)
        {
            SettingsManager.ChangeSettings(valueDebits, valueTariff, valueAuotAssign);
            LogHelper.WriteStatus(User, this, "Global settings were edited.");
            return Json(0);
        }

        public JsonResult GetSettings()
        {
            List<string> settings = SettingsManager.Get();
            return Json(settings);
        }
        #endregion
    }
    #endregion
}
