/*
 * Renders the personal area, issue, work order, AI and integration views, nav bar components
 * included, and checks that each action of the listed controllers matches a URL in the texts of
 * its test. Most checks go through the local Unreached helper, which checks several controllers at
 * once and reports all misses in one assertion. Controllers with their own exceptions are checked
 * directly through WebPages.Unreached. The shared Rows model gives each table view a single row to
 * render.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using ViewTypeModel = QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewTypeModel;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The pages of the subscriber's personal area, of issues and work orders, of the AI sections and
    /// of the integrations, rendered through the server's view engine: each action of their
    /// controllers is reached from one of them.
    /// </summary>
    public class WebScreensServicesTests
    {
        /// <summary>
        /// One anonymous row with ID 1, passed as the model of the table views so each is rendered
        /// with one row.
        /// </summary>
        private static readonly object[] Rows = { new { ID = 1 } };

        /// <summary>
        /// Runs WebPages.Unreached for each controller with LiqPayStep3 excepted, prefixes each
        /// miss with its controller as "Controller.Action /route", and asserts that the combined
        /// sequence is empty, so one failure lists the misses of every controller. For a controller
        /// without a LiqPayStep3 action, the exception changes nothing.
        /// </summary>
        private static void Unreached(IEnumerable<string> pages, params string[] controllers) =>
            Assert.Empty(controllers.SelectMany(c => WebPages.Unreached(c, pages, "LiqPayStep3").Select(a => c + "." + a)));

        /// <summary>
        /// The subscriber nav bar component is rendered with PersonalArea as controller, next to
        /// each personal area page and the two scripts that build URLs in code.
        /// </summary>
        [Fact]
        public async Task PersonalAreaPages_ReachEveryActionOfTheSubscribersPages()
        {
            // One message carrying an AttachmentID, so the chat view is rendered with an
            // attachment set.
            var chat = new IssueChatModel { IssueID = 1, Messages = new List<IssueMessage> { new IssueMessage { IssueID = 1, AttachmentID = 2 } } };
            // The first steps of both payment providers are included, and PayPal's second step
            // gets an Amount of 10.5 as a decimal.
            var pages = new List<string>
            {
                await WebPages.Render("PersonalArea", "~/Views/Shared/Components/AbonentNavBar/Default.cshtml"),
                await WebPages.Render("PersonalAreaAccount", "~/Views/PersonalAreaAccount/Index.cshtml", new object()),
                await WebPages.Render("PersonalAreaData", "~/Views/PersonalAreaData/Index.cshtml", new object()),
                await WebPages.Render("PersonalAreaDocuments", "~/Views/PersonalAreaDocuments/Index.cshtml"),
                await WebPages.Render("PersonalAreaDocuments", "~/Views/PersonalAreaDocuments/Table.cshtml", Rows),
                await WebPages.Render("PersonalAreaPhonebook", "~/Views/PersonalAreaPhonebook/Index.cshtml"),
                await WebPages.Render("PersonalAreaPhonebook", "~/Views/PersonalAreaPhonebook/Table.cshtml", Rows),
                await WebPages.Render("PersonalAreaPhones", "~/Views/PersonalAreaPhones/Index.cshtml"),
                await WebPages.Render("PersonalAreaDestinations", "~/Views/PersonalAreaDestinations/Index.cshtml"),
                WebPages.WebRoot("js/PersonalArea/Destinations/treeTable.js"),
                await WebPages.Render("PersonalAreaSettings", "~/Views/PersonalAreaSettings/Index.cshtml", new object()),
                await WebPages.Render("PersonalAreaPayments", "~/Views/PersonalAreaPayments/Index.cshtml"),
                await WebPages.Render("PersonalAreaPayments", "~/Views/PersonalAreaPayments/LiqPay/Step1.cshtml"),
                await WebPages.Render("PersonalAreaPayments", "~/Views/PersonalAreaPayments/PayPal/Step1.cshtml"),
                await WebPages.Render("PersonalAreaPayments", "~/Views/PersonalAreaPayments/PayPal/Step2.cshtml", null, vb => vb["Amount"] = 10.5m),
                WebPages.WebRoot("js/PersonalArea/Issues.js"),
                await WebPages.Render("PersonalAreaIssues", "~/Views/PersonalAreaIssues/Archive.cshtml"),
                await WebPages.Render("PersonalAreaIssues", "~/Views/PersonalAreaIssues/Chat.cshtml", chat),
                await WebPages.Render("PersonalAreaIssues", "~/Views/PersonalAreaIssues/Create.cshtml", new IssuesCreateModel { IssueTypes = new Dictionary<int, string> { [3] = "Line" } }),
                await WebPages.Render("PersonalAreaViewData", "~/Views/PersonalAreaViewData/Index.cshtml", new ViewModel { Name = "group_calls", ViewType = ViewTypeModel.Calls }, vb => vb["IsMy"] = false),
            };

            // PersonalArea/Empty is where the personal area's start redirects when every page is off.
            Assert.Empty(WebPages.Unreached("PersonalArea", pages, "Empty"));
            // Ten controllers in one assertion: each of their actions, LiqPayStep3 aside, must
            // match a URL in this list.
            Unreached(pages, "PersonalAreaAccount", "PersonalAreaData", "PersonalAreaDestinations", "PersonalAreaDocuments", "PersonalAreaIssues",
                "PersonalAreaPayments", "PersonalAreaPhonebook", "PersonalAreaPhones", "PersonalAreaSettings", "PersonalAreaViewData");
        }

        /// <summary>
        /// The main and employee nav bar components are rendered so that links they hold count for
        /// the issue and work order controllers.
        /// </summary>
        [Fact]
        public async Task IssueAndWorkOrderPages_ReachEveryActionOfIssuesAndOrders()
        {
            // One issue with ID 1, shared by the own-issues and all-issues tables.
            var issues = new IssuesPackageModel { Issues = new List<Issue> { new Issue { ID = 1 } } };
            // ActiveOnly is "checked" for the own issues page and empty for the all issues page.
            var pages = new List<string>
            {
                await WebPages.Render("Home", "~/Views/Shared/Components/NavBar/Default.cshtml"),
                await WebPages.Render("EmployeeArea", "~/Views/Shared/Components/EmployeeNavBar/Default.cshtml"),
                await WebPages.Render("Issue", "~/Views/Issue/YourIssues.cshtml", null, vb => vb["ActiveOnly"] = "checked"),
                await WebPages.Render("Issue", "~/Views/Issue/IssuesTable.cshtml", issues),
                await WebPages.Render("Issue", "~/Views/Issue/Chat.cshtml", new IssueChatModel { IssueID = 1, Messages = new List<IssueMessage>() }, vb => vb["BackUrl"] = "/Issue/Your"),
                await WebPages.Render("IssueAll", "~/Views/Issue/AllIssues.cshtml", null, vb => vb["ActiveOnly"] = ""),
                await WebPages.Render("IssueAll", "~/Views/Issue/AllIssuesTable.cshtml", issues),
                await WebPages.Render("IssueType", "~/Views/Issue/Settings.cshtml"),
                await WebPages.Render("IssueType", "~/Views/Issue/IssueTypesTable.cshtml", Rows),
                await WebPages.Render("WorkOrders", "~/Views/WorkOrders/Index.cshtml"),
                await WebPages.Render("EmployeeArea", "~/Views/EmployeeArea/Index.cshtml"),
                await WebPages.Render("EmployeeArea", "~/Views/EmployeeArea/OrdersTable.cshtml", Rows),
            };

            // Attachments are linked from the messages' HTML that the issue manager writes; the
            // no-employee page is where Create and Update send the user when no one has that role.
            Assert.Empty(WebPages.Unreached("Issue", pages, "GetAttachment"));
            // Only NoEmployee is excepted, so the remaining work order actions must be reached
            // from this list, nav bars included.
            Assert.Empty(WebPages.Unreached("WorkOrders", pages, "NoEmployee"));
            // These three go through the helper, so LiqPayStep3 is their only exception.
            Unreached(pages, "IssueAll", "IssueType", "EmployeeArea");
        }

        /// <summary>
        /// The AI index gets FraudIncluded set to true, and the grouping script is added as text so
        /// the URLs it builds count.
        /// </summary>
        [Fact]
        public async Task AIPages_ReachEveryActionOfGroupsPredictionWatchdogAndFraud()
        {
            var pages = new List<string>
            {
                await WebPages.Render("AI", "~/Views/AI/Index.cshtml", null, vb => vb["FraudIncluded"] = true),
                WebPages.WebRoot("js/AI/groupingGroups.js"),
                await WebPages.Render("AIGrouping", "~/Views/AIGrouping/GroupsWizard.cshtml", null, vb => { vb["Groups"] = 3; vb["Begin"] = new DateTime(2025, 1, 1); vb["End"] = new DateTime(2025, 12, 1); }),
                await WebPages.Render("AIGrouping", "~/Views/AIGrouping/GroupsTable.cshtml", Rows),
                await WebPages.Render("AIPrediction", "~/Views/AIPrediction/Index.cshtml"),
                await WebPages.Render("AIPrediction", "~/Views/AIPrediction/PredictionSettings.cshtml", new object()),
                await WebPages.Render("AIPrediction", "~/Views/AIPrediction/AbnormalAbonentsTable.cshtml", Rows),
                await WebPages.Render("AIWatchdog", "~/Views/AIWatchdog/Index.cshtml"),
                await WebPages.Render("AIWatchdog", "~/Views/AIWatchdog/Settings.cshtml", new object()),
                await WebPages.Render("Fraud", "~/Views/Fraud/Index.cshtml"),
                await WebPages.Render("Fraud", "~/Views/Fraud/Settings.cshtml", new object()),
            };

            // Four controllers with no exception but LiqPayStep3, checked against the eleven texts
            // above.
            Unreached(pages, "AIGrouping", "AIPrediction", "AIWatchdog", "Fraud");
        }

        /// <summary>
        /// The 3CX views are rendered under Integration3CX and the SureTax view under SureTax, so
        /// URLs generated from the current controller point at the controllers they are checked
        /// for.
        /// </summary>
        [Fact]
        public async Task IntegrationPages_ReachEveryActionOfHotelSystem3CXSureTaxAndApiUsers()
        {
            // One script entry keyed by its path, handed to the hotel system settings under
            // "Scripts" with Editable set to true.
            var scripts = new Dictionary<string, string> { ["/scripts/bill.cs"] = "bill.cs" };
            var pages = new List<string>
            {
                await WebPages.Render("Integrations", "~/Views/Integrations/Index.cshtml"),
                await WebPages.Render("Integration3CX", "~/Views/Integrations/List/TCX.cshtml", null, vb => vb["IsOn"] = false),
                await WebPages.Render("Integration3CX", "~/Views/Integrations/List/Additional/TCXSettings.cshtml", new object()),
                await WebPages.Render("SureTax", "~/Views/Integrations/List/SureTax.cshtml", null, vb =>
                {
                    vb["Services"] = new Dictionary<int, string> { [1] = "Line" };
                    vb["SureTaxServices"] = new Dictionary<string, string> { ["010101"] = "Local~010101" };
                }),
                await WebPages.Render("HotelSystem", "~/Views/HotelSystem/Index.cshtml"),
                await WebPages.Render("HotelSystem", "~/Views/HotelSystem/Settings.cshtml", null, vb => { vb["Scripts"] = scripts; vb["Editable"] = true; }),
                await WebPages.Render("TariscopeApi", "~/Views/TariscopeApi/Index.cshtml"),
                await WebPages.Render("TariscopeApi", "~/Views/TariscopeApi/UsersTable.cshtml", Rows),
                await WebPages.Render("TariscopeApi", "~/Views/TariscopeApi/ApiList.cshtml"),
            };

            // Integrations itself is not checked; only these four controllers' actions must match
            // a URL in the nine texts above.
            Unreached(pages, "HotelSystem", "Integration3CX", "SureTax", "TariscopeApi");
        }
    }
}
