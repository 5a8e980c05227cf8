/*
 * Runs a multi-step wizard that creates a piece of equipment, for admin users. Each step has a GET
 * action that fills ViewBag from DeviceWizardManager and returns a partial view. Each step also
 * has a POST "_v" action that reads form fields and collects localized validation messages. Only
 * when no message was collected does it hand a step model to StepProcessor, and it answers with
 * JSON holding result and messages. NextStep maps the step just finished to a redirect to the next
 * one, and session values carry state from Index and Step7_v to NextStep and Summary.
 */
using System;
using System.Collections.Generic;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.DeviceWizard;
using QuataRo.Tariscope.WebAdministration.Models.DeviceWizard;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.Common;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Only users in the admin role reach these actions, and the license filter is applied to every
    /// request to this controller.
    /// </summary>
    [Authorize(Roles = "admin")]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class DeviceWizardController : BaseManagementController
    {
        /// <summary>
        /// Supplies the stored settings and lookup lists shown in the step views, and also handles
        /// the wizard counter, first-launch check, root department lookup and cancellation.
        /// </summary>
        private readonly DeviceWizardManager deviceWizardManager;
        /// <summary>
        /// Persists a step's data; each POST action calls it only after that step's checks have
        /// produced no messages.
        /// </summary>
        private readonly StepProcessor stepProcessor;
        /// <summary>
        /// This and the next two fields are used only by Step3_v, to create an observer for the new
        /// device and write its configuration.
        /// </summary>
        private readonly ObserverServerManager observerServerManager;
        private readonly ObserverManager observerManager;
        private readonly MainServer mainServerStorage;

        /// <summary>
        /// Session keys shared between actions: Index writes ZERO_NODES, Step7_v writes the other
        /// two, and NextStep and Summary read them, so a writer and its reader must use the same
        /// key.
        /// </summary>
        private const string ZERO_NODES = "IsZeroNodesKey";
        private const string PRECOMPLETE_ACTION = "PrecompleteActionKey";
        private const string DEVICE_ID = "DeviceIDKey";

        public DeviceWizardController(DeviceWizardManager deviceWizardManager,
                                      StepProcessor stepProcessor,
                                      ObserverServerManager observerServerManager,
                                      ObserverManager observerManager,
                                      MainServer mainServerStorage)
        {
            this.deviceWizardManager = deviceWizardManager;
            this.stepProcessor = stepProcessor;
            this.observerServerManager = observerServerManager;
            this.observerManager = observerManager;
            this.mainServerStorage = mainServerStorage;
        }

        [Route("Wizard")]
        public IActionResult Index()
        {
            // The stored flag is the negation of IsZeroNodes(). When that call returns true, false
            // is stored and NextStep(-1) opens Step0, and otherwise true is stored and the wizard
            // starts at Step1.
            HttpContext.Session.SetBool(ZERO_NODES, !deviceWizardManager.IsZeroNodes());
            return View();
        }
        /// <summary>
        /// Current is the number of the step the client just finished, with -1 meaning the start
        /// page. Values 0 to 6 lead to the step one higher, 7 leads to Summary, and any other
        /// number, for example 8 or -2, ends in a 404.
        /// </summary>
        [Route("Wizard/{Current:int}")]
        public IActionResult NextStep(int Current)
        {
            bool isZeroNodes = HttpContext.Session.GetBool(ZERO_NODES);
            switch (Current)
            {
                case -1:
                    {
                        // With the flag from Index false (IsZeroNodes() was true), the global
                        // settings step Step0 is shown first.
                        if (!isZeroNodes)
                        {
                            return RedirectToAction("Step0", "DeviceWizard");
                        }
                        else if (isZeroNodes)
                        {
                            return RedirectToAction("Step1", "DeviceWizard");
                        }
                        break;
                    }
                case 0:
                    {
                        return RedirectToAction("Step1", "DeviceWizard");
                    }
                case 1:
                    {
                        return RedirectToAction("Step2", "DeviceWizard");
                    }
                case 2:
                    {
                        return RedirectToAction("Step3", "DeviceWizard");
                    }
                case 3:
                    {
                        return RedirectToAction("Step4", "DeviceWizard");
                    }
                case 4:
                    {
                        return RedirectToAction("Step5", "DeviceWizard");
                    }
                case 5:
                    {
                        return RedirectToAction("Step6", "DeviceWizard");
                    }
                case 6:
                    {
                        return RedirectToAction("Step7", "DeviceWizard");
                    }
                case 7:
                    {
                        return RedirectToAction("Summary", "DeviceWizard");
                    }
            }

            return NotFound();
        }

        #region Step 0
        /// <summary>
        /// Preloads the current global settings and the currency lists so the form opens with
        /// existing values.
        /// </summary>
        public IActionResult Step0()
        {
            ViewBag.VAT = deviceWizardManager.GetVAT();
            ViewBag.CountryCode = deviceWizardManager.GetDefaultContryCode();
            ViewBag.CompanyName = deviceWizardManager.GetCompanyName();
            ViewBag.AutoAssingAccountID = deviceWizardManager.GetAutoAssignAccountID();
            ViewBag.CurencyProfiles = deviceWizardManager.LoadCurrencyProfiles();
            ViewBag.CurencyNames = deviceWizardManager.LoadCurrency();
            ViewBag.MainCurencyID = deviceWizardManager.GetMainCurrency();
            return PartialView("Steps/Step_0");
        }
        [HttpPost]
        public IActionResult Step0_v()
        {
            // Every check below runs before anything is saved, so the client receives all messages
            // for the form in one response.
            List<string> messages = new List<string>();
            string CompanyName = (string)Request.Form["CompanyName"];
            string CountryCode = (string)Request.Form["CountryCode"];
            string BackupPath = (string)Request.Form["BackupPath"];
            string CurrencyProfile = (string)Request.Form["CurrencyProfile"];

            // A failed TryParse leaves 0 or false, so a missing or malformed field looks like an
            // unset value. A MainCurrency of "abc" becomes 0 and fails the check below, an absent
            // checkbox becomes false, and BackupPeriod is not checked at all.
            int.TryParse((string)Request.Form["BackupPeriod"], out int BackupPeriod);
            int.TryParse((string)Request.Form["MainCurrency"], out int MainCurrency);
            // The parse uses the server's current culture, so the decimal separator sent by the
            // form must match it, or the value silently becomes 0.0.
            double.TryParse((string)Request.Form["VATPrecent"], out double VATPrecent);

            bool.TryParse((string)Request.Form["AutoGenerateAccountID"], out bool AutoGenerateAccountID);
            bool.TryParse((string)Request.Form["EnableTariscopeJobs"], out bool EnableTariscopeJobs);
            bool.TryParse((string)Request.Form["CreateDBBackups"], out bool CreateDBBackups);
            bool.TryParse((string)Request.Form["EveryMonthClearDB"], out bool EveryMonthClearDB);
            bool.TryParse((string)Request.Form["EveryMonthOptyDB"], out bool EveryMonthOptyDB);
            bool.TryParse((string)Request.Form["UpdateCurrencyProfile"], out bool UpdateCurrencyProfile);

            if (string.IsNullOrWhiteSpace(CompanyName))
            {
                messages.Add(Resource.EmptyCompanyName);
            }
            // Zero is treated as "no currency selected", which also catches a value that could not
            // be parsed.
            if (MainCurrency == 0)
            {
                messages.Add(Resource.MainCurrencyNotSelected);
            }
            // The backup folder must exist on the server's file system only when jobs and database
            // backups are both enabled. With either one off, any BackupPath passes, including an
            // empty one.
            if (EnableTariscopeJobs && CreateDBBackups && (!System.IO.Directory.Exists(BackupPath)))
            {
                messages.Add(Resource.BackupFolderNotEsist);
            }

            if (messages.Count == 0)
            {
                stepProcessor.Step_0(new Step0Model
                {
                    AutoGenerateAccountID = AutoGenerateAccountID,
                    BackupPath = BackupPath,
                    BackupPeriod = BackupPeriod,
                    CompanyName = CompanyName,
                    CountryCode = CountryCode,
                    CreateDBBackups = CreateDBBackups,
                    EnableTariscopeJobs = EnableTariscopeJobs,
                    EveryMonthClearDB = EveryMonthClearDB,
                    EveryMonthOptyDB = EveryMonthOptyDB,
                    MainCurrency = MainCurrency,
                    VATPrecent = VATPrecent,
                    UpdateCurrencyProfile = UpdateCurrencyProfile,
                    CurrencyProfile = CurrencyProfile
                });
            }

            // Every step validator returns this JSON shape, with result true exactly when the
            // messages list is empty.
            return Json(new { result = (messages.Count == 0), messages = messages });
        }
        #endregion

        #region Step 1
        [HttpPost]
        public IActionResult Step1_v()
        {
            List<string> messages = new List<string>();

            // This step only validates the chosen node and saves nothing. The parsed id is echoed
            // back, and it is 0 when the field is missing or not a number.
            int.TryParse((string)Request.Form["SelectedNode"], out int SelectedNodeID);
            if (SelectedNodeID <= 0)
            {
                messages.Add(Resource.MustSelectNode);
            }

            return Json(new { result = (messages.Count == 0), id = SelectedNodeID, messages = messages });
        }

        public IActionResult Step1()
        {
            return PartialView("Steps/Step_1");
        }
        #endregion

        #region Step 2
        [HttpPost]
        public IActionResult Step2_v()
        {
            List<string> messages = new List<string>();
            int id = 0;

            string DeviceName = (string)Request.Form["DeviceName"];
            string LongDistanceCode = (string)Request.Form["LongDistanceCode"];
            string InternationalCode = (string)Request.Form["InternationalCode"];
            string CountryCodes = (string)Request.Form["CountryCodes"];
            string RegionCodes = (string)Request.Form["RegionCodes"];
            int.TryParse((string)Request.Form["NodeID"], out int NodeID);
            // All three checks are independent, so a request with no name, no country codes and no
            // node returns three messages.
            if (string.IsNullOrWhiteSpace(DeviceName))
            {
                messages.Add(Resource.EquipmentEmptyName);
            }
            if (string.IsNullOrWhiteSpace(CountryCodes))
            {
                messages.Add(Resource.EmptyCountryCode);
            }
            if (NodeID <= 0)
            {
                messages.Add(Resource.MustSelectNode);
            }

            if (messages.Count == 0)
            {
                // Step_2 returns the id of the created device, and a value of zero or less is
                // treated as a failed creation.
                id = stepProcessor.Step_2(new Step2Model
                {
                    CountryCodes = CountryCodes,
                    DeviceName = DeviceName,
                    InternationalCode = InternationalCode,
                    LongDistanceCode = LongDistanceCode,
                    RegionCodes = RegionCodes,
                    NodeID = NodeID
                });

                if (id <= 0)
                {
                    messages.Add(Resource.EquipmentNotCreated);
                }
            }

            // The id is 0 whenever validation failed or creation did not happen.
            return Json(new { result = (messages.Count == 0), id = id, messages = messages });
        }

        public IActionResult Step2()
        {

            ViewBag.CountryCode = deviceWizardManager.GetDefaultContryCode();
            ViewBag.CountryCodes = deviceWizardManager.CountryCodes();
            return PartialView("Steps/Step_2");
        }
        #endregion

        #region Step 3
        [HttpPost]
        public IActionResult Step3_v()
        {
            List<string> messages = new List<string>();
            string ObserverName = string.Empty;

            string pbxTypes = (string)Request.Form["pbxTypes"];
            string FLOWIDs = (string)Request.Form["FLOWIDs"];
            string ObserverType = (string)Request.Form["ObserverType"];
            string DataSourceConfiguration = (string)Request.Form["DataSourceConfiguration"];
            bool.TryParse((string)Request.Form["EnableFLOW"], out bool EnableFLOW);
            bool.TryParse((string)Request.Form["CreateObserver"], out bool CreateObserver);
            bool.TryParse((string)Request.Form["AggregateToNetowrks"], out bool AggregateToNetowrks);
            int.TryParse((string)Request.Form["DeviceID"], out int DeviceID);

            // Collector ports are required only when FLOW is enabled, and the data source
            // configuration is required only when an observer is to be created.
            if (EnableFLOW && string.IsNullOrWhiteSpace(FLOWIDs))
            {
                messages.Add(Resource.EmptyNetFlowCollectorProts);
            }
            if (CreateObserver && string.IsNullOrWhiteSpace(DataSourceConfiguration))
            {
                messages.Add(Resource.ObserverNotConfigured);
            }
            // A non-positive DeviceID is reported as a critical wizard error rather than as a user
            // input error. The same rule is repeated in steps 4 to 7.
            if (DeviceID <= 0)
            {
                messages.Add(Resource.DeviceWizardCriticalError);
            }

            if (messages.Count == 0)
            {
                // Step_3 runs before the observer is created, so its settings stay saved even when
                // observer creation fails afterwards.
                stepProcessor.Step_3(new Step3Model
                {
                    pbxTypes = pbxTypes,
                    DeviceID = DeviceID,
                    AggregateToNetowrks = AggregateToNetowrks,
                    EnableFLOW = EnableFLOW,
                    FLOWIDs = FLOWIDs
                });

                if (CreateObserver)
                {
                    // The observer server list is refreshed from MainServer's current observers
                    // before an observer is created for the device.
                    observerServerManager.Update(mainServerStorage.GetObservers().ToObserverServerItem());

                    ObserverName = observerServerManager.CreateObserver(DeviceID);

                    // The configuration is loaded by the returned name and then given the device
                    // id, the selected source type and its configuration text.
                    ObserverConfiguration configuration = observerManager.GetConfiguration(ObserverName);

                    configuration.EquipmentId = DeviceID;
                    configuration.DataSourceType = ObserverType;
                    configuration.DataSourceConfiguration = DataSourceConfiguration;

                    // Encrypt is called after all fields are set and before serialization, so the
                    // JSON passed to UpdateConfiguration reflects the state after encryption.
                    configuration.Encrypt();

                    observerManager.UpdateConfiguration(ObserverName, JsonConvert.SerializeObject(configuration));
                }

                // An empty or whitespace name from CreateObserver is reported as a failed observer
                // creation. When CreateObserver is false, the empty name is expected and produces
                // no message.
                if (string.IsNullOrWhiteSpace(ObserverName) && CreateObserver)
                {
                    messages.Add(Resource.ObserverNotCreated);
                }
            }

            // The observer field is an empty string whenever no observer was created.
            return Json(new
            {
                result = (messages.Count == 0),
                observer = ObserverName,
                messages = messages
            });
        }

        public IActionResult Step3()
        {
            ViewBag.PBXTypes = deviceWizardManager.GetPBXTypes();
            ViewBag.DataSources = deviceWizardManager.GetAllDataSources();
            return PartialView("Steps/Step_3");
        }
        #endregion

        #region Step 4
        [HttpPost]
        public IActionResult Step4_v()
        {
            List<string> messages = new List<string>();

            string AccessCode = (string)Request.Form["AccessCode"];
            // A provider id of zero or less, including an unparsable value, fails the check.
            // AccessCode is passed on unchecked and may be null.
            int.TryParse((string)Request.Form["SelectedProvider"], out int SelectedProvider);
            int.TryParse((string)Request.Form["DeviceID"], out int DeviceID);

            if (DeviceID <= 0)
            {
                messages.Add(Resource.DeviceWizardCriticalError);
            }
            if (SelectedProvider <= 0)
            {
                messages.Add(Resource.MustSelectProvider);
            }

            if (messages.Count == 0)
            {
                stepProcessor.Setp_4(new Step4Model
                {
                    AccessCode = AccessCode,
                    SelectedProvider = SelectedProvider,
                    DeviceID = DeviceID
                });
            }

            return Json(new { result = (messages.Count == 0), messages = messages });
        }

        public IActionResult Step4()
        {
            return PartialView("Steps/Step_4");
        }
        #endregion

        #region Step 5
        [HttpPost]
        public IActionResult Step5_v()
        {
            List<string> messages = new List<string>();
            // AutoDNPlane is false when the field is missing or not "true"/"false".
            bool.TryParse((string)Request.Form["AutoDNPlane"], out bool AutoDNPlane);
            int.TryParse((string)Request.Form["DeviceID"], out int DeviceID);

            if (DeviceID <= 0)
            {
                messages.Add(Resource.DeviceWizardCriticalError);
            }

            if (messages.Count == 0)
            {
                stepProcessor.Step_5(new Step5Model
                {
                    AutoDNPlane = AutoDNPlane,
                    DeviceID = DeviceID
                });
            }

            return Json(new { result = (messages.Count == 0), messages = messages });
        }

        public IActionResult Step5()
        {
            // The three localized resource strings are passed to GetDNRangeTypes to build the list
            // for the Step5 view.
            ViewBag.Types = deviceWizardManager.GetDNRangeTypes(Resource.PhoneNumbers,
                                                                Resource.IPv4Addresses,
                                                                Resource.IPv6Addresses);
            return PartialView("Steps/Step_5");
        }
        #endregion

        #region Step 6
        [HttpPost]
        public IActionResult Step6_v()
        {
            List<string> messages = new List<string>();
            // Step 6 only checks the device id, and nothing is persisted by this action.
            int.TryParse((string)Request.Form["DeviceID"], out int DeviceID);
            if (DeviceID <= 0)
            {
                messages.Add(Resource.DeviceWizardCriticalError);
            }

            return Json(new { result = (messages.Count == 0), messages = messages });
        }

        public IActionResult Step6()
        {
            // The providers list is loaded with the localized CallType_NV resource string as its
            // argument.
            ViewBag.Providers = deviceWizardManager.GetProviders(Resource.CallType_NV);
            return PartialView("Steps/Step_6");
        }
        #endregion

        #region Step 7
        [HttpPost]
        public IActionResult Step7_v()
        {
            List<string> messages = new List<string>();

            // pKey is not validated, so a missing or malformed value reaches Step_7 and the
            // session as 0.
            int.TryParse((string)Request.Form["pKey"], out int pKey);
            int.TryParse((string)Request.Form["DeviceID"], out int DeviceID);
            if (DeviceID <= 0)
            {
                messages.Add(Resource.DeviceWizardCriticalError);
            }

            if (messages.Count == 0)
            {
                stepProcessor.Step_7(new Step7Model
                {
                    DeviceID = DeviceID,
                    pKey = pKey
                });
                // Both values are written to the session only after a successful Step_7, and
                // Summary reads them back to choose its content and root department.
                HttpContext.Session.SetInt(PRECOMPLETE_ACTION, pKey);
                HttpContext.Session.SetInt(DEVICE_ID, DeviceID);
            }

            return Json(new { result = (messages.Count == 0), messages = messages });
        }

        public IActionResult Step7()
        {
            return PartialView("Steps/Step_7");
        }
        #endregion

        #region Summary
        /// <summary>
        /// Summary increments the wizard counter on every request, so reloading this view counts
        /// the completion again.
        /// </summary>
        public IActionResult Summary()
        {
            ViewBag.Action = HttpContext.Session.GetInt(PRECOMPLETE_ACTION);
            ViewBag.IsFirst = deviceWizardManager.IsFirstLaunch();
            // Negating the session flag restores the original IsZeroNodes() result stored by
            // Index.
            ViewBag.ZeroNodes = !HttpContext.Session.GetBool(ZERO_NODES);
            int DeviceID = HttpContext.Session.GetInt(DEVICE_ID);
            ViewBag.RootDepartment = deviceWizardManager.GetRootDepartment(DeviceID);
            int counter = deviceWizardManager.IncrementWizardCounter();
            LogHelper.WriteStatus(User, this, $"Equipment creation wizard completed. Current counter: {counter}");
            return PartialView("Summary");
        }

        [HttpPost]
        public IActionResult Increment()
        {
            int counter = deviceWizardManager.IncrementWizardCounter();
            LogHelper.WriteStatus(User, this, $"Equipment creation wizard closed on start. Current counter: {counter}");
            return Json(new { result = true });
        }
        #endregion

        /// <summary>
        /// Step is used only in the log message. DeviceID comes from the route, and ObserverName is
        /// bound from the request, so it is null when the client sends none.
        /// </summary>
        [Route("Wizard/Cancel/{Step:int}/{DeviceID:int}")]
        [HttpPost]
        public IActionResult Cancel(int Step,
                                    int DeviceID,
                                    string ObserverName)
        {
            // Cancellation is handed to the manager with the device and observer name before the
            // counter is bumped. The response is always result true once the call returns.
            deviceWizardManager.Cancel(DeviceID, ObserverName);
            int counter = deviceWizardManager.IncrementWizardCounter();
            LogHelper.WriteStatus(User, this, $"Equipment creation wizard Canceled on the step#{Step}. Current counter: {counter}");
            return Json(new { result = true });
        }
    }
}
