/*
 * Handles the POST actions that act on global notifications and returns { result = true } from
 * each of them. The simple actions hand straight off to GlobalNotificationsManager. A watchdog
 * silence notification becomes damaged-day records for the chosen PBXs, loses their entries from
 * its JSON list, and is resolved only when the list is empty. A fraud notification is either
 * resolved, which updates the stored fraud limits for count and duration alerts, or closed, which
 * puts the call into the fraud category. Both fraud actions resolve the notification even when
 * their processing fails.
 */
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Caching.Distributed;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    public class GlobalNotificationController : TariscopeController
    {
        /// <summary>
        /// Cache key that SetLastBuildDate overwrites with an empty string.
        /// </summary>
        private const string LAST_BUILD_DATE = "LAST_BUILD_DATE_CACHE_KEY";

        private readonly GlobalNotificationsManager globalNotificationsManager;
        private readonly DamagedDaysManager damagedDaysManager;
        private readonly CallsManager callsManager;
        private readonly CategoriesManager categoriesManager;

        private readonly IDistributedCache cache;

        public GlobalNotificationController(GlobalNotificationsManager globalNotificationsManager,                                            
                                            DamagedDaysManager damagedDaysManager,
                                            IDistributedCache cache,
                                            CallsManager callsManager,
                                            CategoriesManager categoriesManager)
        {
            this.globalNotificationsManager = globalNotificationsManager;
            this.damagedDaysManager = damagedDaysManager;
            this.cache = cache;
            this.callsManager = callsManager;
            this.categoriesManager = categoriesManager;
        }

        [Route("GlobalNotification/ny")]
        [HttpGet]
        public IActionResult NewYear()
        {
            return View();
        }

        [Route("GlobalNotification/cny")]
        [HttpPost]
        public IActionResult CongratulateNewYear()
        {
            globalNotificationsManager.CongratulateNewYear();

            return Json(new { result = true });
        }

        [Route("GlobalNotification/csc")]
        [HttpPost]
        public IActionResult ShowCalendar()
        {
            globalNotificationsManager.ShowCalendar();

            return Json(new { result = true });
        }

        [Route("GlobalNotification/stl")]
        [HttpPost]
        public async Task<IActionResult> SetLastBuildDate()
        {
            globalNotificationsManager.SetLastBuildDate();
            // This runs after the manager has stored the build date, and replaces the cached value
            // with an empty string.
            await cache.SetStringAsync(LAST_BUILD_DATE, "");

            return Json(new { result = true });
        }

        [Route("GlobalNotification/rn/{ID:int}")]
        [HttpPost]
        public IActionResult ResolveAnyNotification(int ID)
        {
            globalNotificationsManager.ResolveNotification(ID);
            
            return Json(new { result = true });            
        }

        [Route("GlobalNotification/srn/{ID:int}/{DT}")]
        [HttpPost]
        public IActionResult ResolveWatchdogNotifications(int ID, long DT, string PBXs)
        {
            bool removeSource = false;
            // DT is a value from DateTime.ToBinary; FromBinary restores the ticks and kind, and
            // only the date part is used below.
            var dt = DateTime.FromBinary(DT);

            // With no PBX list, one damaged day is added with PBX id -1 and an empty description,
            // and the notification is then resolved outright.
            if (string.IsNullOrWhiteSpace(PBXs)) 
            {
                damagedDaysManager.Add(dt.Year, Convert.ToByte(dt.Month), Convert.ToByte(dt.Day), -1, "");
                removeSource = true;

            } 
            else 
            {
                // The watchdog notification's Data holds a JSON array of SilenceErrorNotification
                // entries, one per PBX.
                var notification = globalNotificationsManager.GetWatchdogNotification();
                if (notification != null) 
                {
                    var notificationsJson = JsonConvert.DeserializeObject<List<SilenceErrorNotification>>(notification.Data);
                    // Ids are separated by commas and empty parts are dropped, so "3,,7" gives 3
                    // and 7; TryParse skips any part that is not a number.
                    var idsToRemove = PBXs.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                    foreach (string s in idsToRemove)
                    {
                        if (int.TryParse(s, out int pbxid))
                        {
                            // A damaged day is added for every parsed id, even when the list has
                            // no entry for that PBX. The result of Add is ignored.
                            damagedDaysManager.Add(dt.Year, Convert.ToByte(dt.Month), Convert.ToByte(dt.Day), pbxid, "");

                            // Only the first entry with this PBXID is removed.
                            var removeNotification = notificationsJson.FirstOrDefault(x => x.PBXID == pbxid);
                            if (removeNotification != null)
                            {
                                notificationsJson.Remove(removeNotification);
                            }
                        }
                    }

                    // An empty list resolves the whole notification. Otherwise the remaining
                    // entries are written back to Data and saved, and the notification stays open.
                    if (notificationsJson.Count == 0)
                    {
                        removeSource = true;
                    } 
                    else 
                    {
                        notification.Data = JsonConvert.SerializeObject(notificationsJson);
                        globalNotificationsManager.Update(notification);
                    }
                } 
                else
                {
                    // With no watchdog notification, nothing is recorded and ID is not resolved,
                    // but the response still reports true.
                    removeSource = false;
                }
            }

            if (removeSource) 
            {
                globalNotificationsManager.ResolveNotification(ID);
            }

            return Json(new { result = true });
        }

        [Route("GlobalNotification/rfn/{ID:int}")]
        [HttpPost]
        public IActionResult ResolveFraudNotification(int ID)
        {
            var notification = globalNotificationsManager.GetNotification(ID);
            if (notification != null)
            {
                try
                {
                    // AbonentID and DID from the notification's Data choose the fraud record to
                    // adjust, and data may be null if none matches.
                    var notificationModel = JsonConvert.DeserializeObject<NotificationModel>(notification.Data);
                    var data = globalNotificationsManager.GetFraudData(notificationModel.AbonentID, notificationModel.DID);
                    // Only FraudCount and FraudDuration change the stored fraud data; every other
                    // type listed here leaves it as it is.
                    switch (notificationModel.Type)
                    {
                        case NotificationType.BLACK_LIST:
                            //do nothing
                            break;
                        case NotificationType.FraudCount:
                            {
                                if (data != null)
                                {
                                    // Resolving a FraudCount alert adds 2 to the stored
                                    // CurrentCount. For example, a count of 10 becomes 12.
                                    data.CurrentCount = data.CurrentCount + 2;
                                    globalNotificationsManager.UpdateFraudData(data);
                                }
                            }
                            break;
                        case NotificationType.FraudDuration:
                            {
                                if (data != null)
                                {
                                    // MaxDuration only ever grows: with a limit of 300, a call of
                                    // 420 sets it to 420, while a call of 200 leaves it unchanged.
                                    var dur = globalNotificationsManager.GetCallDuration(notificationModel.CallID);
                                    if (dur > data.MaxDuration)
                                    {
                                        data.MaxDuration = dur;
                                        globalNotificationsManager.UpdateFraudData(data);
                                    }
                                }
                            }
                            break;
                        case NotificationType.DISTINCT_DID_NO:
                            //do noting
                            break;
                        case NotificationType.DISTINCT_DID_CAPACITY:
                            //do noting
                            break;
                        case NotificationType.DISTINCT_TELEPHONES_NO:
                            //do noting
                            break;
                        case NotificationType.DISTINCT_TELEPHONES_CAPACITY:
                            //do noting
                            break;
                        case NotificationType.AFTER_HOURS_CALLS:
                            //do noting
                            break;
                    }
                }
                catch
                {
                }
            }

            // Any exception above is swallowed, so the notification is resolved even when Data
            // cannot be parsed, and also when no notification with this ID is found.
            globalNotificationsManager.ResolveNotification(ID);
            return Json(new { result = true });
        }

        [Route("GlobalNotification/cfn/{ID:int}")]
        [HttpPost]
        public IActionResult CloseFraudNotification(int ID)
        {
            var notification = globalNotificationsManager.GetNotification(ID);
            if (notification != null)
            {
                try
                {
                    // CallID from the notification's Data picks the call whose category is
                    // changed.
                    var o = JsonConvert.DeserializeObject<NotificationModel>(notification.Data);
                    var fraudCat = categoriesManager.GetFraudCategory(false);
                    callsManager.SetCallCategory(o.CallID, fraudCat);
                }
                catch
                { }
            }

            // The notification is resolved whether or not the category change succeeded.
            globalNotificationsManager.ResolveNotification(ID);
            return Json(new { result = true });
        }
    }
}
