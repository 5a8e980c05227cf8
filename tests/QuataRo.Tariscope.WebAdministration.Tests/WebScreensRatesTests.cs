/*
 * Renders the tax, variables, day types, networks, codes, rates, plans, currencies, services,
 * bundles, account summary and payment views. Each controller's actions are checked against its
 * own group of rendered pages rather than one shared list. A URL therefore counts for a controller
 * only if it appears in that controller's group, which is why some groups reuse a page rendered
 * for another controller.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Models;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The rates, services, codes and accounts pages, rendered by the server's view engine, hold a
    /// control for each action of their controllers.
    /// </summary>
    public class WebScreensRatesTests
    {
        /// <summary>
        /// One entry (key 1), reused for every dictionary-valued view data item below: categories,
        /// rates, plans, providers, currencies and services.
        /// </summary>
        private static readonly Dictionary<int, string> List = new Dictionary<int, string> { [1] = "One" };

        [Fact]
        public async Task TaxesVariablesDayTypesAndNetworksPagesReachTheirActions()
        {
            // This single rendered list is the only text checked for Tax, so every Tax action
            // except Index must be linked from it.
            var taxes = new[] { await WebPages.Render("Tax", "~/Views/Tax/Index.cshtml", new List<TaxModel> { new TaxModel(4, "c", "s", "f", 1) }) };
            var variables = new[]
            {
                await WebPages.Render("SystemVariables", "~/Views/SystemVariables/Index.cshtml"),
                await WebPages.Render("SystemVariables", "~/Views/SystemVariables/SysVarsTable.cshtml", new List<SystemVariableModel> { new SystemVariableModel { Key = "k" } }),
            };
            // The third item is the provider codes page of TelephoneCodes. It is checked with
            // DayTypes here and reused for IPNetworks below, so its URLs to either controller
            // count.
            var dayTypes = new[]
            {
                await WebPages.Render("DayTypes", "~/Views/DayTypes/Index.cshtml", null, v => v["ID"] = 2),
                await WebPages.Render("DayTypes", "~/Views/DayTypes/DayTypesTable.cshtml", new List<IPNetworkModel> { new IPNetworkModel { ID = 3 } }),
                await WebPages.Render("TelephoneCodes", "~/Views/TelephoneCodes/ProviderCodes.cshtml", null, v => { v["ID"] = 2; v["CategoryList"] = List; v["Tariffs"] = new List<DAL.Tarif>(); }),
            };
            // The day types table is rendered here with DayTypesServices as the controller in
            // RouteData. URLs the view generates without naming a controller therefore point at
            // DayTypesServices rather than DayTypes.
            var serviceDayTypes = new[]
            {
                await WebPages.Render("DayTypesServices", "~/Views/DayTypesServices/Index.cshtml"),
                await WebPages.Render("DayTypesServices", "~/Views/DayTypes/DayTypesTable.cshtml", new List<IPNetworkModel> { new IPNetworkModel { ID = 3 } }),
                await WebPages.Render("CustomerServices", "~/Views/CustomerServices/Index.cshtml"),
            };
            // Reuses the provider codes output from dayTypes instead of rendering it again.
            var networks = new[]
            {
                dayTypes[2],
                await WebPages.Render("IPNetworks", "~/Views/IPNetworks/Index.cshtml", null, v => { v["ID"] = 2; v["RateList"] = List; v["CategoryList"] = List; }),
                await WebPages.Render("IPNetworks", "~/Views/IPNetworks/IPNetworksTable.cshtml", new List<IPNetworkModel> { new IPNetworkModel { ID = 3 } }),
            };
            Assert.Empty(WebPages.Unreached("Tax", taxes, "Index"));
            // With Index and Search excepted, every other variables action must appear in the
            // index page or its one-row table.
            Assert.Empty(WebPages.Unreached("SystemVariables", variables, "Index", "Search"));
            // No exception here, so even Index must match a URL in the three day type texts.
            Assert.Empty(WebPages.Unreached("DayTypes", dayTypes));
            Assert.Empty(WebPages.Unreached("DayTypesServices", serviceDayTypes));
            Assert.Empty(WebPages.Unreached("IPNetworks", networks));
        }

        /// <summary>
        /// DisTree is "e" on the codes index and "checked" on the provider codes page. The import
        /// page gets plans, providers and currencies, all as the shared one-entry dictionary.
        /// </summary>
        [Fact]
        public async Task TelephoneCodesPagesReachTheirActions()
        {
            var pages = new[]
            {
                await WebPages.Render("TelephoneCodes", "~/Views/TelephoneCodes/Index.cshtml", null, v => v["DisTree"] = "e"),
                await WebPages.Render("TelephoneCodes", "~/Views/TelephoneCodes/ProviderCodes.cshtml", null, v => { v["ID"] = 2; v["DisTree"] = "checked"; v["CategoryList"] = List; v["Tariffs"] = new List<DAL.Tarif>(); }),
                await WebPages.Render("TelephoneCodesImport", "~/Views/TelephoneCodesImport/Index.cshtml", null, v => { v["Planes"] = List; v["Providers"] = List; v["Currencies"] = List; }),
            };
            // The codes page is opened from the nav bar, the provider's from the tracing table; Childs and SetSort are the tree scripts'.
            Assert.Empty(WebPages.Unreached("TelephoneCodes", pages, "Index", "IndexProvider", "GetChilds", "SetSort"));
            // Every import action, Index included, must be reached from the three texts of this
            // test.
            Assert.Empty(WebPages.Unreached("TelephoneCodesImport", pages));
        }

        [Fact]
        public async Task RatesAndServicesPagesReachTheirActions()
        {
            // The rate plan list is the shared dictionary, with "1" given as the selected plan.
            var plans = List;
            var rates = new[]
            {
                await WebPages.Render("ServiceRate", "~/Views/ServiceRate/Index.cshtml", null, v => { v["RatePlanes"] = plans; v["SelectedRatePlane"] = "1"; }),
                await WebPages.Render("ServiceRate", "~/Views/ServiceRate/ServiceRatesEdit.cshtml", new TaxModel()),
            };
            var planes = new[]
            {
                await WebPages.Render("RatePlanes", "~/Views/RatePlanes/Index.cshtml"),
                await WebPages.Render("RatePlanes", "~/Views/RatePlanes/RatePlansEditServicesTable.cshtml", new List<RatePlaneServiceModel> { new RatePlaneServiceModel { ID = 3, PlaneID = 1 } }),
            };
            // A single page. Only the CurrencyRates actions outside the five names excepted below
            // must be linked from it, and at least one must remain, or Unreached's NotEmpty check
            // fails.
            var currencies = new[] { await WebPages.Render("CurrencyRates", "~/Views/CurrencyRates/Index.cshtml") };
            var services = new[]
            {
                await WebPages.Render("CustomerServices", "~/Views/CustomerServices/Index.cshtml"),
                await WebPages.Render("CustomerServices", "~/Views/CustomerServices/FromFile.cshtml"),
                await WebPages.Render("CustomerServices", "~/Views/CustomerServices/ServiceHistoryTable.cshtml", new List<CustomerServiceHistoryItemModel> { new CustomerServiceHistoryItemModel { ID = 3, ServiceID = 1 } }),
            };
            // The bundles group also holds the customer services index and the account summary
            // index, so URLs on those pages count toward CustomerServicesBundles.
            var bundles = new[]
            {
                services[0],
                await WebPages.Render("CustomerServicesBundles", "~/Views/CustomerServicesBundles/Index.cshtml"),
                await WebPages.Render("CustomerServicesBundles", "~/Views/CustomerServicesBundles/BundlesTable.cshtml", new List<DAL.Bundle> { new DAL.Bundle { ID = 3 } }),
                await WebPages.Render("CustomerServicesBundles", "~/Views/CustomerServicesBundles/EditBundle.cshtml", new DAL.Bundle(), v => v["Services"] = List),
                await WebPages.Render("CustomerServicesBundles", "~/Views/CustomerServicesBundles/ServicesInBundleTable.cshtml", new List<ServiceInBundleFullModel> { new ServiceInBundleFullModel { BundleID = 3, ServiceID = 1 } }),
                await WebPages.Render("AccountSummary", "~/Views/AccountSummary/Index.cshtml"),
            };
            // With Index excepted, the other rate actions must be matched from the index page or
            // the edit form rendered with an empty TaxModel.
            Assert.Empty(WebPages.Unreached("ServiceRate", rates, "Index"));
            Assert.Empty(WebPages.Unreached("RatePlanes", planes, "Index", "Search"));
            Assert.Empty(WebPages.Unreached("CurrencyRates", currencies, "Index", "Search", "GetCurrencyRatesTable", "AddRate", "DeleteRate"));
            Assert.Empty(WebPages.Unreached("CustomerServices", services, "Index", "Search"));
            // No exception for bundles, so every bundle action must match a URL in the six texts
            // above.
            Assert.Empty(WebPages.Unreached("CustomerServicesBundles", bundles));
        }

        [Fact]
        public async Task AccountSummaryAndPaymentsPagesReachTheirActions()
        {
            // Payments gets a one-item Abonents list, and its table gets a single row wrapping an
            // empty PaymentModel.
            var pages = new[]
            {
                await WebPages.Render("AccountSummary", "~/Views/AccountSummary/Index.cshtml", null, v => v["ActiveOnly"] = true),
                await WebPages.Render("AccountSummary", "~/Views/AccountSummary/OneTimeServiceImport.cshtml", null, v => v["Services"] = new List<Managers.Base.Service>()),
                await WebPages.Render("Payment", "~/Views/Payment/Payments.cshtml", null, v => v["Abonents"] = new List<string> { "A" }),
                await WebPages.Render("Payment", "~/Views/Payment/PaymentsTable.cshtml", new List<PaymentItemModel> { new PaymentItemModel(new PaymentModel()) }),
                await WebPages.Render("Payment", "~/Views/Payment/FromFile.cshtml"),
            };
            // The tree's own actions are reached by the 019 subscriber tables and their scripts.
            Assert.Empty(WebPages.Unreached("AccountSummary", pages, "Index", "Index1", "GetDepartments", "GetAbonents", "GetAbonentsSearch", "GetSummary"));
            // Only Get is excepted for Payment, and FromFile's output is scanned along with the
            // other payment pages.
            Assert.Empty(WebPages.Unreached("Payment", pages, "Get"));
        }
    }
}
