using System.Collections.Generic;
using System.Threading.Tasks;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The subscriber screens (the list, a subscriber's page and its sections, the imports, the
    /// restricted subscribers) and the damaged days and categories pages, rendered through the
    /// server's view engine, reach every action of their controllers. Each controller's Index that
    /// is left out is the nav bar's.
    /// </summary>
    public class WebScreensSubscribersTests
    {
        private static readonly object[] Rows = { new { ID = 1, NodeID = 2, FullName = "A" } };

        [Fact]
        public async Task SubscriberPagesReachTheirActions()
        {
            var pages = new List<string> { WebPages.WebRoot("js/Subscribers/fredns.js"), await WebPages.Render("Subscribers", "~/Views/Subscribers/Index.cshtml") };
            foreach (var table in new[] { "SubscribersTreeTable", "SubscribersNoTreeTable", "AbonentServicesTable", "PersonalCostTable", "DamagesTable", "SubscriberDocsTable", "ContactsTable", "AuxIDTable", "ExtensionIPTable", "RestrictionsTable" })
                pages.Add(await WebPages.Render("Subscribers", $"~/Views/Subscribers/Tables/{table}.cshtml", Rows, routeValues: new { ID = 1 }));
            pages.Add(await WebPages.Render("Subscribers", "~/Views/Subscribers/Tables/Subscriber.cshtml", 1));
            foreach (var section in new[] { "ContactsSection", "AuxIDSection", "AbonentAddressesSection", "AbonentPlansSection", "DNPlansSection", "ExtensionIPSection", "RestrictionsSection", "EditMultiAbonents", "FromFile" })
                pages.Add(await WebPages.Render("Subscribers", $"~/Views/Subscribers/{section}.cshtml", viewBag: vd => { vd["ID"] = 1; vd["DNID"] = 1; }));
            pages.Add(await WebPages.Render("RestrictedSubscribers", "~/Views/Subscribers/RestrictedSubscribers.cshtml"));
            pages.Add(await WebPages.Render("SubscribersImport", "~/Views/SubscribersImport/Index.cshtml"));

            Assert.Empty(WebPages.Unreached("Subscribers", pages, "Index"));
            Assert.Empty(WebPages.Unreached("SubscribersImport", pages));
            Assert.Empty(WebPages.Unreached("RestrictedSubscribers", pages));
        }

        [Fact]
        public async Task DamagedDaysAndCategoriesPagesReachTheirActions()
        {
            Assert.Empty(WebPages.Unreached("DamagedDays", new[] { await WebPages.Render("DamagedDays", "~/Views/DamagedDays/Index.cshtml") }, "Index"));
            var root = new QuataRo.Tariscope.DAL.Category { ID = 1, Name = "Root" };
            root.Categories.Add(new QuataRo.Tariscope.DAL.Category { ID = 7, Name = "Sub", ParentID = 1 });
            var categories = new[] { await WebPages.Render("Categories", "~/Views/Categories/Index.cshtml"), await WebPages.Render("Categories", "~/Views/Categories/CategoriesTreeTable.cshtml", new List<QuataRo.Tariscope.DAL.Category> { root }) };
            Assert.Empty(WebPages.Unreached("Categories", categories, "Index"));
            // The sub-category is listed with its own row's Get and Delete.
            Assert.Contains("action=\"/Categories/Delete/7\"", categories[1]);
        }
    }
}
