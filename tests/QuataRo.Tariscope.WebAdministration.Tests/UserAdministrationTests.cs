/*
 * Drives AccountController's user administration against the database of the shared ServerStandIn
 * fixture, through a WebServer signed in as "admin". The constructor first makes sure the three
 * roles the controller assigns exist, then takes the Identity UserManager so that outcomes can be
 * checked beside the controller's own results. One test walks a user through create, edit, list,
 * export and delete in that order, each step reading what the previous one stored. The other test
 * checks what Create refuses and that Edit keeps the password. Each test removes the users it
 * made, since the database outlives the test class.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.DependencyInjection;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Services;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The administrators' user administration in AccountController, as the server's Startup
    /// makes it: Identity with the server's password rules, its users kept in the SQL Server
    /// stand-in (as are the devices and departments of the edit page).
    /// </summary>
    [Collection("SqlServer")]
    public class UserAdministrationTests : IDisposable
    {
        private readonly WebServer web;
        private readonly UserManager<TariscopeUser> users;
        private readonly AccountController controller;

        public UserAdministrationTests(ServerStandIn standIn)
        {
            // xUnit builds a new instance of this class for each test, so each test gets its own
            // WebServer, which Dispose releases.
            web = new WebServer(standIn, "admin");
            var roles = web.Services.GetRequiredService<RoleManager<IdentityRole>>();
            // Roles stay in the shared database from one test to the next, so each role is created
            // only when it is absent. A constructor cannot await, hence Result and Wait.
            foreach (var role in new[] { TariscopeDatabaseInitializer.ADMIN_ROLE, TariscopeDatabaseInitializer.SIMPLE_USER_ROLE, TariscopeDatabaseInitializer.DB_USER_ROLE })
                if (!roles.RoleExistsAsync(role).Result) roles.CreateAsync(new IdentityRole(role)).Wait();
            users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            // The same controller instance serves every action below, so its ModelState carries
            // over from one call to the next unless it is cleared.
            controller = web.Controller<AccountController>("Create");
        }

        public void Dispose() => web.Dispose();

        [Fact]
        public async Task Administrator_CreatesEditsListsExportsAndDeletesAUser()
        {
            var created = await controller.Create(new EditUserModel
            {
                Name = "Operator",
                Mail = "operator@example.com",
                NewPassword = "secret",
                NewPasswordCompare = "secret",
                Role_SimpleUser = true,
                AllowedDevices = new Dictionary<int, bool> { [3] = true },
                DenyMenuItems = new Dictionary<string, bool> { ["deny_Sql"] = true }
            });

            Assert.Equal(nameof(AccountController.Users), Assert.IsType<RedirectToActionResult>(created).ActionName);
            var user = await users.FindByEmailAsync("operator@example.com");
            Assert.True(await users.CheckPasswordAsync(user, "secret"));
            // The ticked menu denials are stored as JSON. With no nodes chosen, AllowedNodes is
            // stored as the empty object "{}".
            Assert.Equal("{\"deny_Sql\":true}", user.DenyMenuItems);
            Assert.Equal("{}", user.AllowedNodes);

            // Edit by id returns the view model rebuilt from the stored user, which is what the
            // next steps change and post back.
            var edit = Assert.IsType<EditUserModel>(Assert.IsType<ViewResult>(await controller.Edit(user.Id)).Model);
            Assert.True(edit.Role_SimpleUser);
            Assert.True(edit.IsAllowDevice(3));
            edit.Role_SimpleUser = false;
            edit.Role_Admin = true;
            edit.Role_Db_User = true;
            // The posted model sets no new password, so the stored one must survive the edit, as
            // checked below.
            Assert.IsType<RedirectToActionResult>(await controller.Edit(edit));
            // Roles come back in no set order, so they are sorted before comparing. The
            // simple-user role is gone after the switch.
            Assert.Equal(new[] { TariscopeDatabaseInitializer.ADMIN_ROLE, TariscopeDatabaseInitializer.DB_USER_ROLE },
                (await users.GetRolesAsync(user)).OrderBy(x => x));
            Assert.True(await users.CheckPasswordAsync(user, "secret"));

            // Load returns the users as the model of a partial view. The list may hold users made
            // by other tests, so the one with this mail is picked out.
            var listed = Assert.Single(Assert.IsType<List<UserModel>>(Assert.IsType<PartialViewResult>(await controller.Load()).Model), x => x.Mail == "operator@example.com");
            Assert.Equal("operator@example.com", listed.Mail);
            Assert.True(listed.IsAdmin);

            // Export writes its file under this temp root. JsonResult.Value is an anonymous
            // object, so Success and File are read by reflection.
            TempPathManager.ConfigureRootFolder(Path.Combine(Path.GetTempPath(), "UserAdministrationTests"));
            object export = Assert.IsType<JsonResult>(await controller.Export("html")).Value;
            Assert.True((bool)export.GetType().GetProperty("Success").GetValue(export));
            string file = (string)export.GetType().GetProperty("File").GetValue(export);
            Assert.Contains("operator@example.com", File.ReadAllText(file));
            File.Delete(file);

            Assert.IsType<RedirectToActionResult>(await controller.Delete(user.Id));
            Assert.Null(await users.FindByEmailAsync("operator@example.com"));
        }

        /// <summary>
        /// A user needs exactly one of the main roles and a password repeated alike; a new user
        /// needs a password, an edited one keeps it when none is given. Nothing is saved otherwise.
        /// </summary>
        [Fact]
        public async Task Save_RefusesAUserWithoutOneMainRoleOrWithPasswordsThatDiffer()
        {
            async Task<ViewResult> Refused(EditUserModel model)
            {
                // Without clearing, errors from the previous refusal would stay in ModelState, and
                // the message checks below must see only the current call's errors.
                controller.ModelState.Clear();
                var view = Assert.IsType<ViewResult>(await controller.Create(model));
                Assert.Equal("Edit", view.ViewName);
                return view;
            }

            // Counting the users before and after the five refusals shows that none of them saved
            // anything.
            int count = users.Users.ToList().Count;
            await Refused(new EditUserModel { Mail = "a@example.com", NewPassword = "secret", NewPasswordCompare = "secret" });
            Assert.Contains(Resources.Resource.UserMastHaveRole, controller.ModelState[""].Errors.Select(x => x.ErrorMessage));
            await Refused(new EditUserModel { Mail = "a@example.com", NewPassword = "secret", NewPasswordCompare = "secret", Role_Admin = true, Role_SimpleUser = true });
            Assert.Contains(Resources.Resource.UserTwoRolesAtSameTime, controller.ModelState[""].Errors.Select(x => x.ErrorMessage));
            await Refused(new EditUserModel { Mail = "a@example.com", NewPassword = "secret", NewPasswordCompare = "secret2", Role_Admin = true });
            // A new user with no password at all is refused even when it has a valid role.
            await Refused(new EditUserModel { Mail = "a@example.com", Role_Admin = true });
            await Refused(new EditUserModel { Mail = "not an address", NewPassword = "secret", NewPasswordCompare = "secret", Role_Admin = true });
            Assert.Equal(count, users.Users.ToList().Count);

            controller.ModelState.Clear();
            await controller.Create(new EditUserModel { Mail = "a@example.com", NewPassword = "secret", NewPasswordCompare = "secret", Role_Admin = true });
            var user = await users.FindByEmailAsync("a@example.com");
            // An edit without a password changes the mail but keeps the stored password, which is
            // then found under the new mail.
            Assert.IsType<RedirectToActionResult>(await controller.Edit(new EditUserModel { Id = user.Id, Mail = "b@example.com", Role_Admin = true }));
            var edited = await users.FindByEmailAsync("b@example.com");
            Assert.True(await users.CheckPasswordAsync(edited, "secret"));
            // The user is deleted directly so the shared database keeps no user from this test.
            await users.DeleteAsync(edited);
        }
    }
}
