/*
 * Picks at most one banner to render in the shared layout by checking candidates in a fixed
 * priority order: watchdog and fraud alerts for admin or aiaccess users first, then the
 * day-modifier calendar prompt, the post-update notice, the New Year greeting and finally license
 * expiry. Each Handle method returns null when its case does not apply, and InvokeAsync returns
 * the first non-null result, falling back to the default view. Build date and license state are
 * kept in the distributed cache so that most requests skip the manager and license lookups.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Caching.Distributed;
using Newtonsoft.Json;
using QuataRo.Fraud.Models;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Components
{
    [ViewComponent(Name = "GlobalNotification")]
    public class GlobalNotificationComponent : ViewComponent
    {
        /// <summary>
        /// Cache key holding the build date last read from the notifications manager; it is stored
        /// without expiry options.
        /// </summary>
        private const string LAST_BUILD_DATE = "LAST_BUILD_DATE_CACHE_KEY";
        /// <summary>
        /// Cache key holding either the sentinel "1" (license still fine) or the formatted expiry
        /// day; entries live for five minutes.
        /// </summary>
        private const string IS_VALID_STILL = "IS_VALID_STILL_CACHE_KEY";

        private readonly DevicesManager devicesManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly GlobalNotificationsManager globalNotificationsManager;
        private readonly IDistributedCache cache;
        private readonly CallsManager callsManager;
        private readonly LicenseService licenseService;
        private readonly CustomerServicesManager customerServicesManager;

        public GlobalNotificationComponent(GlobalNotificationsManager globalNotificationsManager, IDistributedCache cache, DevicesManager devicesManager, UserManager<TariscopeUser> userManager, CallsManager callsManager, LicenseService licenseService, CustomerServicesManager customerServicesManager)
        {
            this.globalNotificationsManager = globalNotificationsManager;
            this.cache = cache;
            this.devicesManager = devicesManager;
            this.userManager = userManager;
            this.callsManager = callsManager;
            this.licenseService = licenseService;
            this.customerServicesManager = customerServicesManager;
        }

        /// <summary>
        /// Order matters: an earlier non-null handler hides every later one, so a pending watchdog
        /// alert suppresses even the license warning for privileged users. Users with neither role
        /// skip straight to the day-modifier check.
        /// </summary>
        public async Task<IViewComponentResult> InvokeAsync()
        {
            IViewComponentResult result;
            bool isAdmin = User.IsInRole("admin");
            bool isAiAccess = User.IsInRole("aiaccess");
            if (isAdmin || isAiAccess)
            {
                result = HandleWatchdog();
                if (result != null)
                {
                    return result;
                }
                result = HandleFraud(isAdmin);
                if (result != null)
                {
                    return result;
                }
            }
            result = HandleServicesDayModifiers();
            if (result != null)
            {
                return result;
            }
            result = await HandleUpdate();
            if (result != null)
            {
                return result;
            }
            result = HandleHolidays();
            if (result != null)
            {
                return result;
            }
            result = await HandleKey();
            if (result != null)
            {
                return result;
            }
            return View();
        }

        [NonAction]
        private IViewComponentResult HandleHolidays()
        {
            // Shows the greeting from 1 to 7 January in server local time, unless the manager
            // reports it was already acknowledged.
            if (DateTime.Now.Month == 1 && DateTime.Now.Day <= 7 && !globalNotificationsManager.IsCongratulatedNewYear())
            {
                return View("HappyNewYear");
            }
            return null;
        }

        [NonAction]
        private async Task<IViewComponentResult> HandleUpdate()
        {
            // A cached value short-circuits the manager call; a missing or whitespace-only entry
            // triggers a reload.
            string result = await cache.GetStringAsync(LAST_BUILD_DATE);
            if (string.IsNullOrWhiteSpace(result))
            {
                result = globalNotificationsManager.GetLastBuildDate();
                if (result != null)
                {
                    // Only a non-null build date is cached, so a null result is looked up again on
                    // the next request.
                    await cache.SetStringAsync(LAST_BUILD_DATE, result);
                }
            }
            // The update notice appears whenever the stored build date differs from
            // CurrentVersion.Release, so it keeps showing until that stored value matches the
            // running release.
            return result != CurrentVersion.Release ? View("SuccessfullyUpdate") : null;
        }

        [NonAction]
        private async Task<IViewComponentResult> HandleKey()
        {
            string result = await cache.GetStringAsync(IS_VALID_STILL);
            if (string.IsNullOrWhiteSpace(result))
            {
                DateTime validTo = await licenseService.ValidTo();
                // A date at or before 1 January 1900 is treated as no expiry and stored as the
                // sentinel "1".
                if (validTo > new DateTime(1900, 1, 1))
                {
                    // With the expiry ten days away, now plus three days is earlier, giving "1"
                    // and no warning; with it two days away the day and month text, such as "14
                    // March", is cached and passed as the KeyExpired model.
                    result = DateTime.Now.AddDays(3) < validTo ? "1" : validTo.ToString("dd MMMM");
                }
                else
                {
                    result = "1";
                }
                await cache.SetStringAsync(IS_VALID_STILL, result, new DistributedCacheEntryOptions
                {
                    AbsoluteExpiration = DateTimeOffset.Now.AddMinutes(5)
                });
            }
            return result == "1" ? null : View("KeyExpired", result);
        }

        [NonAction]
        private IViewComponentResult HandleWatchdog()
        {
            GlobalNotification notification = globalNotificationsManager.GetWatchdogNotification();
            if (notification == null)
            {
                return null;
            }
            // The notification payload is a JSON list; ViewBag.ID carries the notification ID so
            // the view can refer back to it.
            List<SilenceErrorNotification> notifications = JsonConvert.DeserializeObject<List<SilenceErrorNotification>>(notification.Data);
            ViewBag.ID = notification.ID;
            // An entry with PBXID -1 takes precedence: only the first such entry is rendered
            // alone, and the device list is not loaded.
            if (notifications.Any(x => x.PBXID == -1))
            {
                return View("WatchdogSingle", notifications.First(x => x.PBXID == -1));
            }
            // The multiple-entry view gets all devices in ViewBag.PBXs so each entry's PBXID can
            // be matched to a device.
            ViewBag.PBXs = devicesManager.LoadAllDevices(true, new Dictionary<int, bool>());
            return View("WatchdogMultiple", notifications);
        }

        [NonAction]
        private IViewComponentResult HandleFraud(bool IsAdmin)
        {
            List<GlobalNotification> notifications = globalNotificationsManager.GetFraudNotifications();
            if (notifications == null || notifications.Count == 0)
            {
                return null;
            }
            Dictionary<int, Tuple<NotificationModel, LiteCallModel>> alerts = new Dictionary<int, Tuple<NotificationModel, LiteCallModel>>();
            foreach (GlobalNotification notification in notifications)
            {
                NotificationModel model = JsonConvert.DeserializeObject<NotificationModel>(notification.Data);
                // Keyed by notification ID, so two notifications with the same ID make
                // Dictionary.Add throw; each alert pairs its decoded model with the call loaded by
                // its CallID.
                alerts.Add(notification.ID, new Tuple<NotificationModel, LiteCallModel>(model, callsManager.GetLiteCall(model.CallID)));
            }
            ViewBag.IsAdmin = IsAdmin;
            return View("FraudAlert", alerts);
        }

        [NonAction]
        private IViewComponentResult HandleServicesDayModifiers()
        {
            // All three conditions must hold: the calendar prompt was not yet shown, the
            // every-day-with-calendar check passes, and no calendar exists for the current year.
            if (!globalNotificationsManager.IsShowedCalendar() && customerServicesManager.IsExistEveryDayWithCalndar() && !customerServicesManager.IsExistThisYearCalendar())
            {
                return View("DayModifiers");
            }
            return null;
        }
    }
}
