using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Claims;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.AspNetCore.Routing;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Services;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The administrators' user administration in AccountController, over Identity in memory
    /// (the devices and departments of the edit page come from the SQL Server stand-in).
    /// </summary>
    [Collection("SqlServer")]
    public class UserAdministrationTests : IDisposable
    {
        private readonly ServiceProvider provider;
        private readonly IServiceScope scope;
        private readonly UserManager<TariscopeUser> users;
        private readonly AccountController controller;

        public UserAdministrationTests(ServerStandIn standIn)
        {
            var services = new ServiceCollection();
            services.AddLogging();
            services.AddControllersWithViews();
            services.AddDbContext<TariscopeDatabaseContext>(x => x.UseInMemoryDatabase(Guid.NewGuid().ToString()));
            services.AddIdentity<TariscopeUser, IdentityRole>().AddEntityFrameworkStores<TariscopeDatabaseContext>().AddDefaultTokenProviders();
            provider = services.BuildServiceProvider();
            scope = provider.CreateScope();
            var roles = scope.ServiceProvider.GetRequiredService<RoleManager<IdentityRole>>();
            foreach (var role in new[] { TariscopeDatabaseInitializer.ADMIN_ROLE, TariscopeDatabaseInitializer.SIMPLE_USER_ROLE, TariscopeDatabaseInitializer.DB_USER_ROLE })
                roles.CreateAsync(new IdentityRole(role)).Wait();
            users = scope.ServiceProvider.GetRequiredService<UserManager<TariscopeUser>>();
            controller = new AccountController(scope.ServiceProvider.GetRequiredService<SignInManager<TariscopeUser>>(), users, new AbonentUsersManager(null), new UsersManager())
            {
                ControllerContext = new ControllerContext(new ActionContext(
                    new DefaultHttpContext { RequestServices = scope.ServiceProvider, User = new ClaimsPrincipal(new ClaimsIdentity(new[] { new Claim(ClaimTypes.Name, "admin@example.com") }, "Identity.Application")) },
                    new RouteData(new RouteValueDictionary { ["controller"] = "Account" }),
                    new ControllerActionDescriptor()))
            };
        }

        public void Dispose()
        {
            scope.Dispose();
            provider.Dispose();
        }

        [Fact]
        public async Task Administrator_CreatesEditsListsExportsAndDeletesAUser()
        {
            var created = await controller.Create(new EditUserModel
            {
                Name = "Operator",
                Mail = "operator@example.com",
                NewPassword = "Secret-1",
                NewPasswordCompare = "Secret-1",
                Role_SimpleUser = true,
                AllowedDevices = new Dictionary<int, bool> { [3] = true },
                DenyMenuItems = new Dictionary<string, bool> { ["deny_Sql"] = true }
            });

            Assert.Equal(nameof(AccountController.Users), Assert.IsType<RedirectToActionResult>(created).ActionName);
            var user = await users.FindByEmailAsync("operator@example.com");
            Assert.True(await users.CheckPasswordAsync(user, "Secret-1"));
            Assert.Equal("{\"deny_Sql\":true}", user.DenyMenuItems);
            Assert.Equal("{}", user.AllowedNodes);

            var edit = Assert.IsType<EditUserModel>(Assert.IsType<ViewResult>(await controller.Edit(user.Id)).Model);
            Assert.True(edit.Role_SimpleUser);
            Assert.True(edit.IsAllowDevice(3));
            edit.Role_SimpleUser = false;
            edit.Role_Admin = true;
            edit.Role_Db_User = true;
            Assert.IsType<RedirectToActionResult>(await controller.Edit(edit));
            Assert.Equal(new[] { TariscopeDatabaseInitializer.ADMIN_ROLE, TariscopeDatabaseInitializer.DB_USER_ROLE },
                (await users.GetRolesAsync(user)).OrderBy(x => x));
            Assert.True(await users.CheckPasswordAsync(user, "Secret-1"));

            var listed = Assert.Single(Assert.IsType<List<UserModel>>(Assert.IsType<PartialViewResult>(await controller.Load()).Model));
            Assert.Equal("operator@example.com", listed.Mail);
            Assert.True(listed.IsAdmin);

            TempPathManager.ConfigureRootFolder(Path.Combine(Path.GetTempPath(), "UserAdministrationTests"));
            object export = Assert.IsType<JsonResult>(await controller.Export("html")).Value;
            Assert.True((bool)export.GetType().GetProperty("Success").GetValue(export));
            string file = (string)export.GetType().GetProperty("File").GetValue(export);
            Assert.Contains("operator@example.com", File.ReadAllText(file));
            File.Delete(file);

            Assert.IsType<RedirectToActionResult>(await controller.Delete(user.Id));
            Assert.Empty(users.Users);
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
                controller.ModelState.Clear();
                var view = Assert.IsType<ViewResult>(await controller.Create(model));
                Assert.Equal("Edit", view.ViewName);
                return view;
            }

            await Refused(new EditUserModel { Mail = "a@example.com", NewPassword = "Secret-1", NewPasswordCompare = "Secret-1" });
            Assert.Contains(Resources.Resource.UserMastHaveRole, controller.ModelState[""].Errors.Select(x => x.ErrorMessage));
            await Refused(new EditUserModel { Mail = "a@example.com", NewPassword = "Secret-1", NewPasswordCompare = "Secret-1", Role_Admin = true, Role_SimpleUser = true });
            Assert.Contains(Resources.Resource.UserTwoRolesAtSameTime, controller.ModelState[""].Errors.Select(x => x.ErrorMessage));
            await Refused(new EditUserModel { Mail = "a@example.com", NewPassword = "Secret-1", NewPasswordCompare = "Secret-2", Role_Admin = true });
            await Refused(new EditUserModel { Mail = "a@example.com", Role_Admin = true });
            await Refused(new EditUserModel { Mail = "not an address", NewPassword = "Secret-1", NewPasswordCompare = "Secret-1", Role_Admin = true });
            Assert.Empty(users.Users);

            controller.ModelState.Clear();
            await controller.Create(new EditUserModel { Mail = "a@example.com", NewPassword = "Secret-1", NewPasswordCompare = "Secret-1", Role_Admin = true });
            var user = await users.FindByEmailAsync("a@example.com");
            Assert.IsType<RedirectToActionResult>(await controller.Edit(new EditUserModel { Id = user.Id, Mail = "b@example.com", Role_Admin = true }));
            Assert.True(await users.CheckPasswordAsync(await users.FindByEmailAsync("b@example.com"), "Secret-1"));
        }
    }
}
