/*
 * Serves the pages and Ajax endpoints for managing service rates grouped into rate plans, and
 * leaves storage, search, sorting, cookies and export to ServiceRatesManager. Editing a rate spans
 * several requests. A GET editor stores a ServiceRateSettingsModel under one session key, Ajax
 * calls then add, replace or flag its dated settings, modifiers and stages, and the POST action
 * hands that object to the manager to save. Table options such as the selected plan, column
 * visibility, multiselect and show-all-dates live in cookies that are read and written through the
 * manager. Export writes a temporary file and records its path in the session, and a later
 * download returns and deletes only that file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;

using QuataRo.Tariscope.WebAdministration.Export;

using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;

using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Filters;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Every action runs through the AccessMenuItems service filter. The admin role is demanded by
    /// the Authorize attribute on each action that writes rates or plans to the database.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    public class ServiceRateController : BaseManagementController
    {
        // статические переменные для сохранения и загрузки в сессии - объект модификаторов и ключ сессии
        private const string RATE_STORE_KEY = "storing_rate_key";
        /// <summary>
        /// Session key for the ID of the rate saved last by the AddRate, EditRate or CopyRate POST;
        /// GetLastID returns it as JSON.
        /// </summary>
        private const string LAST_USED_ID_KEY = "LastUserServiceRateID";
        /// <summary>
        /// Session key holding the path of the file written by Export; DownloadExport serves a file
        /// only when the requested path equals this value.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeServiceRateExportFile";

        /// <summary>
        /// Shared manager for loading and saving rates and plans, cookie-derived table state and
        /// export settings. Export sets its ForExport, Format and ColumnHeaders before handing it
        /// to the export manager.
        /// </summary>
        private readonly ServiceRatesManager serviceRatesManager;

        /// <summary>
        /// Set by ManagerExportResult when the export manager raises ExportResult during Save.
        /// Export returns it, so it stays false if no result event arrives.
        /// </summary>
        private bool ExportSuccess;

        /// <summary>
        /// Конструктор контроллера провайдерских тарифов
        /// </summary>
        /// <param name="serviceRatesManager">Менеджер провайдерских тарифов</param>
        public ServiceRateController(ServiceRatesManager serviceRatesManager)
        {
            this.serviceRatesManager = serviceRatesManager;
        }
        #region Главные Действия

        //
        // GET: /ServiceRate/
        [Route("ServiceRate")]
        public IActionResult Index()
        {
            // в ViewBag загружаем все тарифные планы
            var planes = serviceRatesManager.LoadRatePlans();
            // The plan list is also kept in a local, because it supplies the default selected plan
            // below.
            ViewBag.RatePlanes = planes;

            // Cookies are read before GetTableColumns; every action here keeps this order before
            // it uses column or sort state.
            serviceRatesManager.ReadCookies(Request, Response);

            // установка колонок и видимости в таблице, источник - куки 
            ViewBag.columnArray = serviceRatesManager.GetTableColumns();
            // Multiselect and ShowAllDates default to "e". Elsewhere ShowAllDates counts as on
            // only when it reads "checked".
            ViewBag.MultiState = serviceRatesManager.ReadCookie(Request, Response, "Multiselect", "e");
            // The key formats to "SelectedRatePlane_" with an empty suffix, the same key that
            // SearchRates and SaveSelectedRate write. Without that cookie the first plan's key is
            // used, or "0" when there are no plans; for plans keyed 3 and 7 the default is "3".
            ViewBag.SelectedRatePlane = serviceRatesManager.ReadCookie(Request, Response, string.Format("SelectedRatePlane_{0}", ""), planes.Count > 0 ? planes.First().Key.ToString() : "0");
            ViewBag.ShowAll = serviceRatesManager.ReadCookie(Request, Response, "ShowAllDates", "e");

            return View();
        }

        #region Действия тарифа в БД
        // GET: /ServiceRate/AddRate/?
        [Authorize(Roles = "admin")]
        [HttpGet]
        [Route("ServiceRate/AddRate/{PlaneID:int}")]
        public IActionResult AddRate(int PlaneID)
        {
            // установка списков валют и тарифных планов
            ViewBag.Currencies = serviceRatesManager.LoadCurrencies();
            // очищаем состояние настроек и устанавливаем идентификатор
            HttpContext.Session.Set(RATE_STORE_KEY, new ServiceRateSettingsModel
            {
                PlaneID = PlaneID
            });

            // установка тарифных планов
            // перезагружаем план и удаляем значение 0, тем самым оставляем только заведённые нами тарифные планы
            // как тариф по-умолчанию, не подходит ни один из существующих
            var planes = serviceRatesManager.LoadRatePlans();
            // By this point the session holds a fresh settings object for PlaneID. Ajax edits
            // therefore start empty, and leftovers from an earlier editor cannot reach this rate's
            // save.
            planes.Remove(0);
            ViewBag.Rates = planes;

            // Завантаження підказок для поля "Опис інституції"
            DictionaryManager DM = new DictionaryManager();
            DM.LoadDictionaries();
            // Known account descriptions from the RateDescriptions dictionary are passed as
            // suggestions; the POST actions add new ones back.
            ViewBag.Descriptions = DM.GetValues("RateDescriptions").Select(item => item.Value);

            // A fresh model bound to the current plan opens the ServiceRatesEdit view, which the
            // edit and copy actions also use.
            return View("ServiceRatesEdit", new ProviderRateModel
            {
                IsForCopy = false,
                RatePlaneID = PlaneID // значение идентификатор на котором находимся
            });
        }

        // POST: /ServiceRate/AddRate/?
        [Authorize(Roles = "admin")]
        [HttpPost]
        [ValidateAntiForgeryToken]
        public IActionResult AddRate(ProviderRateModel model)
        {
            // инициализация выбранных настроек тарифа, для считывания модификаторов
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            // добавляем новый тариф в БД
            int id = serviceRatesManager.AddRate(model, ratePlaneSettings);
            // AddRate saves the model together with the settings pool and modifiers that the Ajax
            // endpoints gathered in the session since the GET editor. The returned new ID is kept
            // for GetLastID.
            HttpContext.Session.SetInt(LAST_USED_ID_KEY, id);

            LogHelper.WriteStatus(User, this, "Add new service-rate - '" + model.Description + "'.");

            // Додаткова обробка поля опис установи (Якщо введеного опису немає В довіднику -> додати в довідник)
            DictionaryManager DM = new DictionaryManager();
            DM.LoadDictionaries();
            // The dictionary values are fetched once, before the loop. Each setting's
            // AccountDescription that matches none of them is then added to the dictionary.
            List<DictionaryModel> RateDescriptions = DM.GetValues("RateDescriptions");

            // Every setting in the pool is checked, including those flagged IsForDelete.
            foreach (ProviderRateSettingsModel setting in ratePlaneSettings.SettingsPool)
            {
                // The null-conditional covers a missing RateDescriptions list: then every
                // description counts as absent and is added.
                if (RateDescriptions?.FirstOrDefault(x => x.Value == setting.AccountDescription) is null)
                    DM.AddValue("RateDescriptions", setting.AccountDescription, false);
            }

            return RedirectToAction("Index", "ServiceRate");
        }

        // GET: /ServiceRate/EditRate/?
        [Authorize(Roles = "admin")]
        [HttpGet]
        [Route("ServiceRate/EditRate/{PlaneID:int}/{ID:int}")]
        public IActionResult EditRate(int PlaneID, int ID)
        {
            // The settings object starts with only PlaneID and is passed to LoadRate by ref.
            // Whatever LoadRate places in it is what the session then holds for the Ajax editors.
            ServiceRateSettingsModel ratePlaneSettings = new ServiceRateSettingsModel
            {
                PlaneID = PlaneID
            };
            ViewBag.Currencies = serviceRatesManager.LoadCurrencies();
            var planes = serviceRatesManager.LoadRatePlans();
            planes.Remove(0);
            ViewBag.Rates = planes;
            ProviderRateModel _model = serviceRatesManager.LoadRate(ID, ref ratePlaneSettings);
            _model.IsForCopy = false;

            // інициалізация выбранных настроек тарифа
            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);

            // Завантаження підказок для поля "Опис інституції"
            DictionaryManager DM = new DictionaryManager();
            DM.LoadDictionaries();
            ViewBag.Descriptions = DM.GetValues("RateDescriptions").Select(item => item.Value);

            return View("ServiceRatesEdit", _model);
        }

        // POST: /ServiceRate/EditRate/?
        [Authorize(Roles = "admin")]
        [HttpPost]
        [Route("ServiceRate/EditRate/{*url}")]
        [ValidateAntiForgeryToken]
        public IActionResult EditRate(ProviderRateModel model)
        {
            // инициализация выбранных настроек тарифа
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            // The session settings built since the GET are saved with the model. model.ID, not a
            // new ID, becomes the last-used ID.
            serviceRatesManager.EditRate(model, ratePlaneSettings);
            HttpContext.Session.SetInt(LAST_USED_ID_KEY, model.ID);
            LogHelper.WriteStatus(User, this, string.Format("Service-rate (id: {0}) was edited.", model.ID));

            // Додаткова обробка поля опис установи (Якщо введеного опису немає В довіднику -> додати в довідник)
            DictionaryManager DM = new DictionaryManager();
            DM.LoadDictionaries();
            List<DictionaryModel> RateDescriptions = DM.GetValues("RateDescriptions");

            // Descriptions are synchronised with the dictionary in the same way as after adding a
            // rate.
            foreach (ProviderRateSettingsModel setting in ratePlaneSettings.SettingsPool)
            {
                if ((RateDescriptions?.FirstOrDefault(x => x.Value == setting.AccountDescription)) is null)
                    DM.AddValue("RateDescriptions", setting.AccountDescription, false);
            }

            return RedirectToAction("Index", "ServiceRate");
        }

        // GET: /ServiceRate/CopyRate/?
        [Authorize(Roles = "admin")]
        [HttpGet]
        [Route("ServiceRate/CopyRate/{PlaneID:int}/{ID:int}")]
        public IActionResult CopyRate(int PlaneID, int ID)
        {
            // Loads the source rate exactly as EditRate does; the difference lies in the POST,
            // which saves through AddRate.
            ServiceRateSettingsModel ratePlaneSettings = new ServiceRateSettingsModel
            {
                PlaneID = PlaneID
            };
            ViewBag.Currencies = serviceRatesManager.LoadCurrencies();
            var planes = serviceRatesManager.LoadRatePlans();
            planes.Remove(0);
            ViewBag.Rates = planes;
            ProviderRateModel _model = serviceRatesManager.LoadRate(ID, ref ratePlaneSettings);
            _model.IsForCopy = false;

            // Завантаження підказок для поля "Опис інституції"
            DictionaryManager DM = new DictionaryManager();
            DM.LoadDictionaries();
            ViewBag.Descriptions = DM.GetValues("RateDescriptions").Select(item => item.Value);

            // інициалізация выбранных настроек тарифа
            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            return View("ServiceRatesEdit", _model);
        }

        // POST: /ServiceRate/CopyRate/?
        [Authorize(Roles = "admin")]
        [HttpPost]
        [Route("ServiceRate/CopyRate/{*url}")]
        [ValidateAntiForgeryToken]
        public IActionResult CopyRate(ProviderRateModel model)
        {
            // инициализация выбранных настроек тарифа, для считывания модификаторов
            int id = serviceRatesManager.AddRate(model, HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY));
            // The loaded rate and its session settings go through AddRate, so the copy is stored
            // as a new rate and its new ID becomes the last-used ID.
            HttpContext.Session.SetInt(LAST_USED_ID_KEY, id);

            LogHelper.WriteStatus(User, this, "Add new service-rate - '" + model.Description + "' (copy).");

            return RedirectToAction("Index", "ServiceRate");
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult GetLastID()
        {
            // Returns the ID stored by the latest save POST in this session.
            return Json(new { success = true, id = HttpContext.Session.GetInt(LAST_USED_ID_KEY) });
        }

        // GET: /ServiceRate/MultiEditRate/?
        [Authorize(Roles = "admin")]
        [Route("ServiceRate/MultiEditRate/{PlaneID:int}")]
        [HttpGet]
        public IActionResult MultiEditRate(int PlaneID, string ids)
        {
            ViewBag.Currencies = serviceRatesManager.LoadCurrencies();
            // A fresh settings object for the plan replaces the session state, as in AddRate.
            HttpContext.Session.Set(RATE_STORE_KEY, new ServiceRateSettingsModel
            {
                PlaneID = PlaneID
            });
            ViewBag.RateName = serviceRatesManager.LoadRatePlans()[PlaneID];

            // ids passes into the model without being parsed and comes back with the POST.
            return View("SerivceRateMultipleEdit", new ProviderRateMultiEditModel
            {
                IDs = ids
            });
        }

        // POST: /ServiceRate/MultiEditRate/?
        [Authorize(Roles = "admin")]
        [HttpPost]
        [Route("ServiceRate/MultiEditRate/{*url}")]
        [ValidateAntiForgeryToken]
        public IActionResult MultiEditRate(ProviderRateMultiEditModel model)
        {
            // Перетворення дати з об'єкта форми у тип DateTime з врахуванням локалізації
            try
            {
                // The two cultures come from the "culture" and "CurrentLanguage" cookies, each
                // defaulting to en-US.
                CultureInfo globalization = new CultureInfo(serviceRatesManager.ReadCookie(Request, Response, "culture", "en-US"));
                CultureInfo localization = new CultureInfo(serviceRatesManager.ReadCookie(Request, Response, "CurrentLanguage", "en-US"));

                // All standard date-time patterns of both cultures are merged, with duplicates
                // dropped by Union, so an input that matches a pattern of either culture is
                // accepted.
                string[] dateFormats = globalization.DateTimeFormat.GetAllDateTimePatterns().Union(localization.DateTimeFormat.GetAllDateTimePatterns()).ToArray();

                // The first culture supplies names and separators, and the result is treated as
                // local time.
                DateTime r = DateTime.ParseExact(Request.Form["RecDate"], dateFormats, globalization, DateTimeStyles.AssumeLocal);
                model.RecDate = r;
            }
            catch { }

            // If a cookie names an unknown culture or RecDate matches no pattern, the exception is
            // swallowed above and model.RecDate keeps the value from model binding.
            serviceRatesManager.MultiEditRate(model);
            LogHelper.WriteStatus(User, this, "service-rates - '" + model.IDs + "' where edited.");

            return RedirectToAction("Index", "ServiceRate");
        }

        #endregion

        #region Возвращение данных
        [Route("ServiceRate/GetRateSettings")]
        [HttpPost]
        public IActionResult GetRateSettings()
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            // success is false when the pool is empty. The whole pool is sent, including entries
            // flagged IsForDelete.
            return Json(new { success = ratePlaneSettings.SettingsPool.Count > 0, settings = ratePlaneSettings.SettingsPool });
        }

        [Route("ServiceRate/GetMainCurrencyID")]
        [HttpPost]
        public IActionResult GetMainCurrencyID()
        {
            return Json(new { success = true, id = serviceRatesManager.GetMainCurrencyID() });
        }
        #endregion

        #region Редактирование тарифа в коллекции
        // POST: /ServiceRate/SendRate/?
        [Route("ServiceRate/SendRate")]
        [HttpPost]
        public IActionResult SendRate()
        {
            // Needs a settings object stored by one of the GET editors. ISession holds only bytes,
            // so changes to this local object reach the session only when Set is called at the
            // end.
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);

            // определяем дату и время тарифа
            var form = Request.Form;
            // DateTime.Parse uses the current thread culture, unlike the cookie-based parsing in
            // MultiEditRate.
            DateTime rd = DateTime.Parse(form["RecDate"]);

            // Every field is parsed strictly, so a missing or malformed value throws before the
            // session is touched. Quotes are stripped from ID first, so "'12'" becomes 12.
            ProviderRateSettingsModel setting = new ProviderRateSettingsModel
            {
                ID = int.Parse(form["ID"].ToString().Replace("'", "")),
                RecDate = rd,
                CurrencyID = int.Parse(form["CurrencyID"]),
                // сохраняем настройки

                RoundDurationDown = bool.Parse(form["RoundDurationDown"]),
                RoundTo = int.Parse(form["RoundTo"]),

                MininmumDuration = int.Parse(form["MininmumDuration"]),

                RoundCostTo = int.Parse(form["RoundCostTo"]),
                RoundCostDown = bool.Parse(form["RoundCostDown"]),

                FreeSeconds = int.Parse(form["FreeSeconds"]),
                SubstractSeconds = int.Parse(form["SubstractSeconds"]),

                ConnectionCostLessThen = decimal.Parse(form["ConnectionCostLessThen"]),
                ThenConnFee = decimal.Parse(form["ThenConnFee"]),
                ElseConnFee = decimal.Parse(form["ElseConnFee"]),

                EnableAccountingMode = bool.Parse(form["EnableAccountingMode"]),
                EverySub = bool.Parse(form["EverySub"]),

                AccountDescription = form["AccountDescription"],
                SingleCall = bool.Parse(form["SingleCall"]),
            };

            // A match is recognised by a nonzero ID. Such an existing entry is removed and the new
            // one appended at the end; with no match the new one is simply appended.
            ProviderRateSettingsModel rateSetting = ratePlaneSettings.SettingsPool.FirstOrDefault(x => x.ID == setting.ID);
            if (rateSetting.ID != 0)
            {
                ratePlaneSettings.SettingsPool.Remove(rateSetting);
            }
            ratePlaneSettings.SettingsPool.Add(setting);

            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            return Json(new { success = true });
        }

        [Route("ServiceRate/DeleteRecRate/{id:int}/{planeID:int}")]
        [HttpPost]
        public IActionResult DeleteRecRate(int id, int planeID)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);

            ProviderRateSettingsModel rateSetting = ratePlaneSettings.SettingsPool.FirstOrDefault(x => x.ID == id);
            // A found entry is kept but flagged IsForDelete and moved to the end, so the pool
            // later passed to AddRate or EditRate still holds it. The session is written only on a
            // match, and the response reports success either way.
            if (rateSetting.ID == id)
            {
                ratePlaneSettings.SettingsPool.Remove(rateSetting);
                rateSetting.IsForDelete = true;
                ratePlaneSettings.SettingsPool.Add(rateSetting);

                HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            }

            return Json(new { success = true });
        }
        #endregion

        #region Редактирование модификаторов

        // GET: /ServiceRate/GetTableWithModifiers/?
        [Route("ServiceRate/GetTableWithModifiers/{id:int}/{sec:int}")]
        [HttpGet]
        public IActionResult GetTableWithModifiers(int id, int sec)
        {
            // id is the same ModifiersPool key that the modifier and stage endpoints receive as
            // RecDateID.
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);

            // Labels by index 0 to 4: any day, workday, Saturday, Sunday, holiday.
            ViewBag.DayType = new string[] { Resources.Resource.ProviderRatesTableAnyDay, Resources.Resource.DayTypeWorkday, Resources.Resource.DayTypeSaturday, Resources.Resource.DayTypeSunday, Resources.Resource.DayTypeHoliday };

            // The first request for an id creates its processor with one common modifier.
            // EditModifier later changes only the rate and minimum cost of that modifier, and
            // DeleteModifier refuses to remove it.
            if (!ratePlaneSettings.ModifiersPool.ContainsKey(id))
            {
                ProviderRatesModifiersProcessor model = new ProviderRatesModifiersProcessor();
                model.Add(new ProviderRateModifierModel
                {
                    ID = model.GetNewID,
                    IsCommon = true
                });
                ratePlaneSettings.ModifiersPool.Add(id, model);
            }

            // устанавливаем количество секунд для отображения в таблице
            ratePlaneSettings.ModifiersPool[id].CustomSeconds = sec <= 0 ? 60 : sec;

            // расчитываем тариф
            ratePlaneSettings.ModifiersPool[id].CalculateRate();

            // сохраняем объект сессии
            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);

            // sec of zero or below falls back to 60 before CalculateRate, so /0 calculates for 60
            // seconds and /30 for 30. The recalculated processor is saved and then rendered by the
            // ProviderRates partial.
            return PartialView("~/Views/ProviderRates/ProviderRatesModifiersTable.cshtml", ratePlaneSettings.ModifiersPool[id]);
        }

        [Route("ServiceRate/GetTableWithStages/{id:int}")]
        [HttpGet]
        public IActionResult GetTableWithStages(int id)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);

            List<ProviderRateStageModel> list = new List<ProviderRateStageModel>();

            if (ratePlaneSettings.ModifiersPool != null && ratePlaneSettings.ModifiersPool.ContainsKey(id))
            {
                // With no pool or no entry for id an empty list is rendered. Stages flagged
                // ForDelete are hidden here but stay in the session.
                list = ratePlaneSettings.ModifiersPool[id].StagesPool.Where(item => !item.ForDelete).ToList();
            }

            return PartialView("~/Views/ProviderRates/ProviderRatesStagesTable.cshtml", list);
        }

        /// <summary>
        /// All values come from route segments, and the decimal constraints must match or the route
        /// is not selected.
        /// </summary>
        [Route("ServiceRate/EditModifier/{ModifierId:int}/{RecDateId:int}/{RateMinute:decimal}/{MinCost:decimal}/{DayType:int}/{FromHour:int}/{ToHour:int}/")]
        [HttpPost]
        public IActionResult EditModifier(int ModifierId, int RecDateId, decimal RateMinute, decimal MinCost, int DayType, int FromHour, int ToHour)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);

            // проверяем сущестует ли дата
            if (ratePlaneSettings.ModifiersPool == null || !ratePlaneSettings.ModifiersPool.ContainsKey(RecDateId))
            {
                return Json(new { success = false });
            }

            // если модификатор не существует - создаем новый
            if (ModifierId == 0)
            {
                // ModifierId 0 means a new modifier, numbered by the processor's GetNewID and
                // added through its Add method.
                ProviderRateModifierModel newItem = new ProviderRateModifierModel
                {
                    ID = ratePlaneSettings.ModifiersPool[RecDateId].GetNewID, // создаем новый идентификатор
                    Rate = RateMinute,
                    MinimumCost = MinCost,
                    DayType = DayType,
                    FromHour = FromHour,
                    ToHour = ToHour
                };
                ratePlaneSettings.ModifiersPool[RecDateId].Add(newItem);
            }
            else // редактируем
            {
                // находим тариф с указанным ID
                ProviderRateModifierModel item = ratePlaneSettings.ModifiersPool[RecDateId].ModifiersPool.FirstOrDefault(x => x.ID == ModifierId);
                // A match is recognised by a nonzero ID; otherwise the request fails and nothing
                // is saved.
                if (item.ID != 0)
                {
                    // удаляем тариф из списка, новые сведения перезаписываем в него, и добавляем изменённый тариф обратно
                    ratePlaneSettings.ModifiersPool[RecDateId].ModifiersPool.Remove(item);

                    // заменяем старые значения измененными
                    item.Rate = RateMinute;
                    item.MinimumCost = MinCost;
                    // For the common modifier only rate and minimum cost change; its day type and
                    // hours are kept whatever was sent.
                    if (!item.IsCommon)
                    {
                        item.DayType = DayType;
                        item.FromHour = FromHour;
                        item.ToHour = ToHour;
                    }

                    // всавляем изменённую запись в список тарифов
                    ratePlaneSettings.ModifiersPool[RecDateId].Add(item);
                }
                else
                {
                    return Json(new { success = false });
                }
            }

            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            return Json(new { success = true });
        }

        [Route("ServiceRate/GetModifier/{modifierID:int}/{RecDateID:int}")]
        [HttpPost]
        public IActionResult GetModifier(int modifierID, int RecDateID)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            // A missing pool or key yields an empty modifier. Otherwise the processor's Get()
            // results are searched by ID, and success says whether the result has a nonzero ID.
            var model = ratePlaneSettings.ModifiersPool == null || !ratePlaneSettings.ModifiersPool.ContainsKey(RecDateID) ? new ProviderRateModifierModel() : ratePlaneSettings.ModifiersPool[RecDateID].Get().FirstOrDefault(x => x.ID == modifierID);
            return Json(new { success = model.ID != 0, modifier = model });
        }

        [Route("ServiceRate/DeleteModifier/{modifierID:int}/{RecDateID:int}")]
        [HttpPost]
        public IActionResult DeleteModifier(int modifierID, int RecDateID)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            if (ratePlaneSettings.ModifiersPool == null || !ratePlaneSettings.ModifiersPool.ContainsKey(RecDateID))
            {
                return Json(new { success = false });
            }

            var modifier = ratePlaneSettings.ModifiersPool[RecDateID].Get().FirstOrDefault(x => x.ID == modifierID);
            // Unknown IDs and the common modifier are refused.
            if (modifier.ID == 0 || modifier.IsCommon)
            {
                return Json(new { success = false });
            }

            // The modifier is not dropped but flagged ForDelete and moved to the end of the pool,
            // so the flag stays in the session settings that are later saved.
            ratePlaneSettings.ModifiersPool[RecDateID].ModifiersPool.Remove(modifier);
            modifier.ForDelete = true;
            ratePlaneSettings.ModifiersPool[RecDateID].ModifiersPool.Add(modifier);
            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            return Json(new { success = true });
        }

        [Route("ServiceRate/EditStage/{stageID:int}/{RecDateID:int}/{Quantity:int}/{Factor:decimal}")]
        [HttpPost]
        public IActionResult EditStage(int stageID, int RecDateID, int Quantity, decimal Factor)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);

            // проверяем сущестует ли дата
            if (ratePlaneSettings.ModifiersPool == null || !ratePlaneSettings.ModifiersPool.ContainsKey(RecDateID))
            {
                return Json(new { success = false });
            }

            // Stage ID 0 creates a stage numbered by GetNewID2 rather than the modifiers'
            // GetNewID, appended directly to StagesPool.
            if (stageID == 0)
            {
                ProviderRateStageModel newItem = new ProviderRateStageModel
                {
                    ID = ratePlaneSettings.ModifiersPool[RecDateID].GetNewID2, // создаем новый идентификатор
                    Quantity = Quantity,
                    Factor = Factor
                };
                ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.Add(newItem);
            }
            else
            {
                ProviderRateStageModel item = ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.FirstOrDefault(x => x.ID == stageID);
                // Editing follows the modifier pattern: find by nonzero ID, remove, update
                // Quantity and Factor, and append.
                if (item.ID != 0)
                {
                    ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.Remove(item);

                    // заменяем старые значения измененными
                    item.Quantity = Quantity;
                    item.Factor = Factor;

                    // всавляем изменённую запись в список ступеней
                    ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.Add(item);
                }
                else
                {
                    return Json(new { success = false });
                }
            }

            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            return Json(new { success = true });
        }

        [Route("ServiceRate/DeleteStage/{stageID:int}/{RecDateID:int}")]
        [HttpPost]
        public IActionResult DeleteStage(int stageID, int RecDateID)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            if (ratePlaneSettings.ModifiersPool == null || !ratePlaneSettings.ModifiersPool.ContainsKey(RecDateID))
            {
                return Json(new { success = false });
            }

            var stage = ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.FirstOrDefault(x => x.ID == stageID);
            if (stage.ID == 0)
            {
                return Json(new { success = false });
            }

            // The stage is flagged ForDelete and kept, as with modifiers; GetTableWithStages then
            // hides it.
            ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.Remove(stage);
            stage.ForDelete = true;
            ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.Add(stage);
            HttpContext.Session.Set(RATE_STORE_KEY, ratePlaneSettings);
            return Json(new { success = true });
        }

        [Route("ServiceRate/GetStage/{stageID:int}/{RecDateID:int}")]
        [HttpPost]
        public IActionResult GetStage(int stageID, int RecDateID)
        {
            ServiceRateSettingsModel ratePlaneSettings = HttpContext.Session.Get<ServiceRateSettingsModel>(RATE_STORE_KEY);
            // Same lookup as GetModifier, but on StagesPool.
            var model = ratePlaneSettings.ModifiersPool == null || !ratePlaneSettings.ModifiersPool.ContainsKey(RecDateID) ? new ProviderRateStageModel() : ratePlaneSettings.ModifiersPool[RecDateID].StagesPool.FirstOrDefault(x => x.ID == stageID);
            return Json(new { success = model.ID != 0, stage = model });
        }
        #endregion

        /// <summary>
        /// Поиск тарифов среди выбранного плана
        /// </summary>
        /// <param name="PlaneID">Индетификатор тарифного плана</param>
        /// <returns>PartialView - тарифы</returns>
        [Route("ServiceRate/Get/{PlaneID:int}")]
        [HttpGet]
        public IActionResult SearchRates(int PlaneID, string Search)
        {
            // Cookies are read first, so the columns and sort state below reflect this request.
            serviceRatesManager.ReadCookies(Request, Response);

            // установка колонок и видимости в таблице, источник - куки & установка списков валют и тарифных планов

            ViewBag.columnArray = serviceRatesManager.GetTableColumns();
            ViewBag.Currencies = serviceRatesManager.LoadCurrencies();
            ViewBag.RatePlanes = serviceRatesManager.LoadRatePlans();

            try
            {
                // ViewBag is dynamic, so this calls the plan collection's Add. If key 0 is already
                // present the failure is ignored, so key 0 exists afterwards either way.
                ViewBag.RatePlanes.Add(0, "");
            }
            catch { }

            // сохраняем выбранный тарифный план
            serviceRatesManager.WriteCookie(Response, string.Format("SelectedRatePlane_{0}", ""), PlaneID.ToString());

            // Sort column and direction from the manager go to the view.
            ViewBag.SortColName = serviceRatesManager.SortColumnName;
            ViewBag.SortDir = serviceRatesManager.IsAsc;

            // LoadRates fetches the plan's rates, all dates only when the ShowAllDates cookie
            // reads "checked". Search then runs with a null term treated as empty, and Sort orders
            // the result for the ServiceRateTable partial.
            return PartialView("ServiceRateTable", serviceRatesManager.Sort(serviceRatesManager.Search(serviceRatesManager.LoadRates(PlaneID, serviceRatesManager.ReadCookie(Request, Response, "ShowAllDates", "e") == "checked"), Search ?? "")));
        }

        /// <summary>
        /// Установка сортировки таблицы тарифов провайдера
        /// </summary>
        /// <returns></returns>
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            serviceRatesManager.ReadCookies(Request, Response);
            // Cookies are read before SetSort, which is handed the Response.
            serviceRatesManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        #region Куки выбранного тарифного плана
        [Route("ServiceRate/SaveSelectedRate/{id:int}")]
        [HttpPost]
        public IActionResult SaveSelectedRate(int id)
        {
            // Same "SelectedRatePlane_" key that Index reads.
            serviceRatesManager.WriteCookie(Response, string.Format("SelectedRatePlane_{0}", ""), id.ToString());
            return Json(new { success = true });
        }

        [Route("ServiceRate/SaveMultiselectState")]
        [HttpPost]
        public IActionResult SaveMultiselectState(string state)
        {
            // A null state is stored as "e", the default that Index reads.
            serviceRatesManager.WriteCookie(Response, "Multiselect", state ?? "e");
            return Json(new { success = true });
        }

        [Route("ServiceRate/SaveShowAllDates")]
        [HttpPost]
        public IActionResult SaveShowAllDates(string state)
        {
            serviceRatesManager.WriteCookie(Response, "ShowAllDates", state ?? "e");
            return Json(new { success = true });
        }
        #endregion

        /// <summary>
        /// Установка видимости колонки таблицы тарифов провайдера
        /// </summary>
        /// <param name="colName">Название колонки</param>
        /// <param name="visible">Видимость колонки</param>
        /// <returns></returns>
        [Route("ServiceRate/SetTableColumnVisability")]
        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // The column name itself is the cookie key, and the value is "True" or "False" from
            // bool.ToString. The refreshed column list is returned.
            serviceRatesManager.WriteCookie(Response, colName, visible.ToString());
            serviceRatesManager.ReadCookies(Request, Response);
            return Json(new { success = true, columns = serviceRatesManager.GetTableColumns() });
        }

        #region Опции в таблице

        [Authorize(Roles = "admin")]
        [Route("ServiceRate/CopyTo/{CurrentPlane:int}/{NewPlane:int}")]
        [HttpPost]
        public IActionResult CopyToOtherPlane(string ids, int CurrentPlane, int NewPlane)
        {
            LogHelper.WriteStatus(User, this, "Copy service-rates (ids: " + ids + ") to other rate plane.");
            // The log line is written before the copy is attempted, whatever the outcome; only the
            // manager's boolean result is returned.
            return Json(new { success = serviceRatesManager.CopyTo(ids, CurrentPlane, NewPlane) });
        }

        [Authorize(Roles = "admin")]
        [Route("ServiceRate/Multiply/{Plane:int}/{Factor:double}")]
        [HttpPost]
        public IActionResult MultiplyRate(int Plane, decimal Factor, string ids)
        {
            LogHelper.WriteStatus(User, this, "Multiply service-rates (ids: " + ids + ").");
            // Factor comes from a route segment constrained as double and is bound to a decimal
            // parameter.
            return Json(new { success = serviceRatesManager.MultiplyRates(Factor, Plane, ids) });
        }

        [Authorize(Roles = "admin")]
        [Route("ServiceRate/CleanRate/{PlaneID:int}")]
        [HttpPost]
        public IActionResult CleanRate(int PlaneID, string ids)
        {
            LogHelper.WriteStatus(User, this, string.Format("Clean service-rates (ids: {0}) for plane (id: {1}).", ids, PlaneID));
            // CleanRates receives the plan's rates, loaded with the ShowAllDates cookie like the
            // table, together with the selected ids.
            return Json(new { success = serviceRatesManager.CleanRates(serviceRatesManager.LoadRates(PlaneID, serviceRatesManager.ReadCookie(Request, Response, "ShowAllDates", "e") == "checked"), ids) });
        }

        [Authorize(Roles = "admin")]
        [Route("ServiceRate/DeleteRate/{PlaneID:int}")]
        [HttpPost]
        public IActionResult DeleteRate(int PlaneID, string ids)
        {
            LogHelper.WriteStatus(User, this, string.Format("Remove service-rates (ids: {0}) from plane (id: {1}).", ids, PlaneID));
            return Json(new { success = serviceRatesManager.DeleteRate(PlaneID, ids) });
        }

        [Authorize(Roles = "admin")]
        [Route("ServiceRate/DeletePlane")]
        [HttpPost]
        public IActionResult DeletePlane(string ids)
        {
            LogHelper.WriteStatus(User, this, "Remove service-rates (ids: " + ids + ").");
            return Json(new { success = serviceRatesManager.DeletePlane(ids) });
        }

        #region Экспорт
        /// <summary>
        /// Подготавливает данные для экспорта файла и начинает его сохранение
        /// </summary>
        /// <param name="type">Тип файла (csv, html, pdf, xlsx)</param>
        /// <returns>Путь до временного файла</returns>
        [Route("ServiceRate/Export/{PlaneID:int}")]
        [HttpPost]
        public async System.Threading.Tasks.Task<IActionResult> Export(int PlaneID, string type)
        {
            try
            {
                // ColumnHeaders lives on the shared manager, so it is localized before the manager
                // is passed to the exporter.
                LocalizationForExport();

                TariscopeExportFileManager TEFM = new TariscopeExportFileManager();
                // Subscribing before Save lets ManagerExportResult set ExportSuccess from the
                // result event.
                TEFM.ExportResult += ManagerExportResult;

                serviceRatesManager.ReadCookies(Request, Response);
                // The exported rows are the plan's rates, following the ShowAllDates cookie as the
                // table does.
                serviceRatesManager.ForExport = serviceRatesManager.LoadRates(PlaneID, serviceRatesManager.ReadCookie(Request, Response, "ShowAllDates", "e") == "checked");

                // формирование пути для сохранения
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                // type chooses the format. "csv" also appends ".txt" to the path, and any value
                // other than html, csv or pdf exports as Excel.
                switch (type)
                {
                    case "html":
                        {
                            serviceRatesManager.Format = ExportTo.Html;
                            break;
                        }
                    case "csv":
                        {
                            ExportFilePath = ExportFilePath + ".txt";
                            serviceRatesManager.Format = ExportTo.Csv;
                            break;
                        }
                    case "pdf":
                        {
                            serviceRatesManager.Format = ExportTo.Pdf;
                            break;
                        }
                    case "xlsx":
                    default:
                        {
                            serviceRatesManager.Format = ExportTo.Excel;
                            break;
                        }
                }

                // Save is awaited before ExportSuccess is read.
                await TEFM.Save(serviceRatesManager.Format, serviceRatesManager, ExportFilePath);

                LogHelper.WriteStatus(User, this, "Export service-rates to " + type + ".");
                // The path is stored in the session even when ExportSuccess is false; only this
                // path can be downloaded afterwards.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, path = ExportFilePath });
            }
            catch (Exception ex)
            {
                // Any exception yields success false with the exception's message and stack trace.
                return Json(new { success = false, message = ex.Message, stackTrace = ex.StackTrace });
            }
        }

        /// <summary>
        /// Предоставляет доступ к экспортированному файлу
        /// </summary>
        /// <param name="file">Путь до временного файла</param>
        /// <param name="type">Тип файла (txt, html, pdf, xlsx)</param>
        /// <returns></returns>
        [Route("ServiceRate/DownloadExport")]
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // Three checks must all pass: a nonblank path, a location inside the temp folder for
            // this type, and equality with the path Export stored in this session.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The file is read fully into memory and then deleted, so each export can be
                // downloaded once.
                byte[] outByteList = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file)) System.IO.File.Delete(file);
                // Time parts are concatenated without zero padding, so hour 9, minute 5, second 3
                // contribute "953".
                return File(outByteList, "application/octet-stream", "Export_service" + string.Format(
                    "_rates_{0}{1}{2}{3}{4}{5}.{6}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type
                    ));
            }
            // When any check fails, null is returned instead of a file.
            return null;
        }

        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            // The allowed folder is the directory of a temp file name generated for the same type;
            // an empty directory means the current directory.
            string folder = System.IO.Path.GetDirectoryName(TempPathManager.GetTempFileName(type));
            string baseFolder = System.IO.Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder);
            // A trailing separator is added so that a sibling folder whose name starts with the
            // same text, such as "exports2" beside "exports", does not pass.
            if (!baseFolder.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal))
                baseFolder += System.IO.Path.DirectorySeparatorChar;
            // GetFullPath resolves ".." segments first, so a path that climbs out of the folder
            // fails the prefix test. The comparison is ordinal and case-sensitive.
            string fullPath = System.IO.Path.GetFullPath(file);
            return fullPath.StartsWith(baseFolder, StringComparison.Ordinal);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // If several ExportResult events are raised during this request's Save, the last one
            // decides the returned success.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // локализация заголовков выгружаемой таблицы
            serviceRatesManager.ColumnHeaders[0] = Resources.Resource.ProviderRatesTableDescription;
            // Indices 0 to 8 are overwritten in place with localized text, except index 1, which
            // is always "ID". ColumnHeaders must already hold at least nine entries.
            serviceRatesManager.ColumnHeaders[1] = "ID";
            serviceRatesManager.ColumnHeaders[2] = Resources.Resource.ProviderRatesTableCurName;
            serviceRatesManager.ColumnHeaders[3] = Resources.Resource.ProviderRatesTableRate;
            serviceRatesManager.ColumnHeaders[4] = Resources.Resource.ProviderRatesTableRateDate;
            serviceRatesManager.ColumnHeaders[5] = Resources.Resource.ProviderRatesTableRounding;
            serviceRatesManager.ColumnHeaders[6] = Resources.Resource.ProviderRatesTableRoundingCost;
            serviceRatesManager.ColumnHeaders[7] = Resources.Resource.ProviderRatesTablePlane;
            serviceRatesManager.ColumnHeaders[8] = Resources.Resource.ProviderRatesTableCText;
        }
        #endregion

        #endregion

        #endregion
    }
}
