/*
 * Drives the subscriber and catalogue screens through controllers that WebServer builds, checking
 * view data, session values, action results and the SQL text or procedures WebServer records as
 * issued. Some tests resolve SubscribersManager or CustomerServicesManager from web.Services and
 * call them without a controller. The access test signs in a user with no role whose
 * AllowedDepartments is an empty object. It then calls a list of changing SubscribersController
 * actions and expects each to answer 403 before any save, delete or move command reaches the
 * database.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Primitives;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The web server's catalogue jobs (subscribers, departments and numbers; rate plans,
    /// services, taxes, currencies and telephone codes), each through its controller as MVC
    /// makes it from the services Startup registers, against the SQL Server stand-in (which
    /// holds none of the product's tables or procedures).
    /// </summary>
    [Collection("SqlServer")]
    public class WebCatalogJobsTests
    {
        private readonly ServerStandIn standIn;
        public WebCatalogJobsTests(ServerStandIn standIn) => this.standIn = standIn;

        [Fact]
        public async Task Subscribers_OpeningANode_KeepsItForTheTableAndReadsItsDevicesAndPlans()
        {
            using var web = new WebServer(standIn, "admin");
            var subscribers = web.Controller<SubscribersController>();

            // Index(5) opens node 5: the id goes both to ViewData for this page and into the
            // session under NodeIDKey, where later table requests of the same session can read it.
            var view = web.View(subscribers, await subscribers.Index(5), "Index");

            Assert.Equal(5, view.ViewData["NodeID"]);
            Assert.Equal(5, QuataRo.Tariscope.WebAdministration.Helpers.SessionExtensions.GetInt(web.HttpContext.Session, "NodeIDKey"));
            Assert.IsType<Dictionary<int, string>>(view.ViewData["Plans"]);
            // These Sent calls are the test's check that the device list query and the plan
            // procedure were issued; their results are not compared.
            web.Sent("SELECT P.ID, (P.NAME + '-' + N.Name) AS FullName FROM PBXs AS P JOIN Nodes AS N ON N.ID = P.NodeID");
            web.Sent("ab_mc_planedetails");
        }

        [Fact]
        public void Departments_HeadsListEndingInAComma_StoresEveryHead()
        {
            using var web = new WebServer(standIn, "admin");
            var subscribers = web.Services.GetRequiredService<SubscribersManager>();

            // The list ends in a comma, and the empty item after it must add no row; the two heads
            // go into one INSERT with a value tuple each, (5, 7) and (5, 8).
            Assert.True(subscribers.SaveDepartmentHeads(5, "7,8,"));

            web.Sent("INSERT INTO DepartmentHeads(DepartmentID, SubscriberID) VALUES (5, 7),(5, 8);");
        }

        [Fact]
        public async Task Subscribers_AUserAllowedNoDepartment_ChangesNoSubscriber()
        {
            // No role name is given, so the signed-in user is no admin, and the user row allows an
            // empty set of departments.
            using var web = new WebServer(standIn);
            var users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            var user = new TariscopeUser { Id = users.GetUserId(web.HttpContext.User), UserName = "nodepartment@example.com", Email = "nodepartment@example.com", AllowedDepartments = "{}" };
            Assert.True((await users.CreateAsync(user)).Succeeded);

            var saved = await web.Controller<SubscribersController>("Save").Save(9, "{\"\\\"FullName\\\"\":\"Smith\"}");
            var savedMany = web.Controller<SubscribersController>("SaveMulti").SaveMulti("9", "{\"\\\"FullName\\\"\":\"Smith\"}");
            var moved = web.Controller<SubscribersController>("MoveAbonent").MoveAbonent(5, "9");
            var deleted = web.Controller<SubscribersController>("DeleteAbonent").DeleteAbonent("9");
            // Several actions below take only an ID and read their other values, such as plan and
            // dates, from the request form, so the form is filled before they run.
            web.HttpContext.Request.Form = new FormCollection(new Dictionary<string, StringValues> { ["from"] = "2024-01-01", ["plan"] = "2", ["fromdt"] = "2024-01-01", ["todt"] = "2024-12-31", ["date"] = "2024-01-01", ["connectdate"] = "2024-01-01" });
            var changed = new List<IActionResult>
            {
                web.Controller<SubscribersController>("ManagePublic").ManagePublic(5, true),
                await web.Controller<SubscribersController>("GeneratePassword").GeneratePassword("9", false),
                await web.Controller<SubscribersController>("GeneratePassword").GeneratePassword("5", true),
                web.Controller<SubscribersController>("Disconnect").Disconnect(9),
                web.Controller<SubscribersController>("AddAbonentPlan").AddAbonentPlan(9),
                web.Controller<SubscribersController>("DNtransfer").DNtransfer("100", "1", "10", DateTime.Today, 9, "", ""),
                web.Controller<SubscribersController>("AddDN").AddDN(1, 9, "100", "", true, true, 0),
                web.Controller<SubscribersController>("AddRestriction").AddRestriction(9, 0, 0, 10m, false, ""),
                web.Controller<SubscribersController>("ClearDebit").ClearDebit(5, true),
                web.Controller<SubscribersController>("SwitchRestrictStatus").SwitchRestrictStatus(9, false),
                web.Controller<SubscribersController>("SaveDatesMulti").SaveDatesMulti("9"),
                web.Controller<SubscribersController>("SaveDates").SaveDates(9),
                web.Controller<SubscribersController>("CreateLinked").CreateLinked(9, false),
                await web.Controller<SubscribersController>("UploadDocument").UploadDocument(9),
                await web.Controller<SubscribersController>("UploadDocumentWithSettings").UploadDocumentWithSettings(9),
                await web.Controller<SubscribersController>("UpdateDocumentWithSettings").UpdateDocumentWithSettings(9, 1),
                web.Controller<SubscribersController>("AssignService").AssignService(9, 1, 1, 10m, true, true, ""),
                web.Controller<SubscribersController>("SaveContact").SaveContact(0, 9, "100", "phone", ""),
                web.Controller<SubscribersController>("SaveAuxID").SaveAuxID(0, 9, 1, "100", "", ""),
                web.Controller<SubscribersController>("AddAddress").AddAddress(9),
            };

            // Every result, the first four included, must be a bare StatusCodeResult of 403 rather
            // than a view, JSON body or redirect.
            Assert.All(changed.Concat(new[] { saved, savedMany, moved, deleted }), x => Assert.Equal(403, Assert.IsType<StatusCodeResult>(x).StatusCode));
            // Save and delete are checked by procedure name through web.Asked, the move by exact
            // command text in web.Sql; none may have been issued.
            Assert.False(web.Asked("ab_mc_abonentsave") || web.Asked("ab_mc_abonentdelete"));
            Assert.DoesNotContain(web.Sql, x => x.Text == "ab_mc_abonentmoveto");
        }

        [Fact]
        public void TelephoneCodes_Page_KeepsTheUsersTableChoices()
        {
            using var web = new WebServer(standIn, "admin");
            // Only the multi-select cookie is sent, named by the screen prefix TelephoneCodes_
            // joined to the controller's MULTISELECT_KEY.
            web.HttpContext.Request.Headers["Cookie"] = "TelephoneCodes_" + TelephoneCodesController.MULTISELECT_KEY + "=d";
            var codes = web.Controller<TelephoneCodesController>();

            var view = web.View(codes, codes.Index(), "Index");

            Assert.Equal("d", view.ViewData["MultiState"]);
            // DisTree has no cookie in the request and still comes out as "e".
            Assert.Equal("e", view.ViewData["DisTree"]);
        }

        [Fact]
        public void Services_HistoryOfANewService_GivesAnEntryAddedAfterADeletionAnIdOfItsOwn()
        {
            using var web = new WebServer(standIn, "admin");
            var manager = web.Services.GetRequiredService<CustomerServicesManager>();
            // The pool is initialised before any edit, and the test reads it back through this
            // manager, so the controller has to write to the same instance.
            manager.InitHistoryPool();
            var services = web.Controller<CustomerServicesController>("EditHistoryItem");
            // Three new entries are added with zero as leading arguments, one per day, and take
            // IDs 1, 2 and 3.
            for (int day = 1; day <= 3; day++) services.EditHistoryItem(0, 0, day, day + ".01.2024 00:00");

            services.DeleteHistoryItem(0, 1);
            // After ID 1 is deleted two entries remain; an ID of count plus one would be 3 and
            // clash with an existing entry, so the new entry must get 4.
            services.EditHistoryItem(0, 0, 4, "4.01.2024 00:00");

            Assert.Equal(new[] { 2, 3, 4 }, manager.HistoryPool.Select(x => x.ID).OrderBy(x => x));
        }
    }
}
