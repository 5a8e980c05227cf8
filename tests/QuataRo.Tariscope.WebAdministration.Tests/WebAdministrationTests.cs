using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Razor.TagHelpers;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Caching.Distributed;
using Microsoft.Extensions.Caching.Memory;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Options;
using OfficeOpenXml;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Database;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Middlewares;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Services;
using QuataRo.Tariscope.WebAdministration.TagHelpers;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// Checks parts of the web server that need no WebServer: the API users' export, sign-in and
    /// JWT handling, the global error middleware, the dialog tag helper, the login action, and the
    /// lockout settings read at startup. The API tests build a LicenseService over an in-memory
    /// distributed cache, and the same service is handed to both the token issuer and
    /// JwtMiddleware. The login and lockout tests build their own service containers, with Identity
    /// over an EF Core in-memory database instead of the SQL Server fixture. Each of them uses a
    /// database under its own name.
    /// </summary>
    [Collection("SqlServer")]
    public class WebAdministrationTests
    {
        /// <summary>
        /// A new cache and service are built on each call, so no cached state passes from one test
        /// to another.
        /// </summary>
        private static LicenseService NewLicenseService() =>
            new LicenseService(new MemoryDistributedCache(Options.Create(new MemoryDistributedCacheOptions())), new HardwareIdentityService());

        [Fact]
        public async Task ApiUsersGrid_ExportsToExcelWithItsRows()
        {
            // The manager is given no licence service; the rows to write come from ForExport.
            var manager = new ApiUsersManager(null)
            {
                Format = ExportTo.Excel,
                ForExport = new List<ApiUser>
                {
                    new ApiUser { Username = "billing", Description = "Billing system" },
                    new ApiUser { Username = "crm", Description = null }
                }
            };
            var export = new TariscopeExportFileManager();
            bool? successful = null;
            // Save reports its outcome through the ExportResult event, captured here. The value
            // stays null if the event never fires.
            export.ExportResult += (s, e) => successful = e.Successful;
            // A unique temp path, deleted in finally whether or not the export succeeds.
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            try
            {
                await export.Save(manager.Format, manager, path);

                Assert.True(successful);
                using (var excel = new ExcelPackage(new FileInfo(path)))
                {
                    // Row 1 holds the headers and each user follows in list order, so two users
                    // end at row 3.
                    var ws = excel.Workbook.Worksheets["Tariscope Export"];
                    Assert.Equal("Username", ws.Cells[1, 1].Text);
                    Assert.Equal("Description", ws.Cells[1, 2].Text);
                    Assert.Equal("billing", ws.Cells[2, 1].Text);
                    Assert.Equal("Billing system", ws.Cells[2, 2].Text);
                    Assert.Equal("crm", ws.Cells[3, 1].Text);
                    Assert.Equal(3, ws.Dimension.End.Row);
                }
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>
        /// The stand-in holds no accounts, so a sign-in with a password is refused.
        /// </summary>
        [Fact]
        public async Task ApiLogin_RefusesAnAccountTheDatabaseDoesNotHold()
        {
            var manager = new ApiUsersManager(NewLicenseService());

            Assert.Null(await manager.Authenticate(new AuthenticateRequest { username = "api", password = "secret" }, "127.0.0.1"));
        }

        /// <summary>
        /// The token a checked account gets (the private step after the hash check) passes
        /// JwtMiddleware from the address it was issued to, and from no other.
        /// </summary>
        [Fact]
        public async Task ApiLogin_TokenPassesJwtMiddlewareFromTheAddressItWasIssuedTo()
        {
            var licenseService = NewLicenseService();
            var manager = new ApiUsersManager(licenseService);
            var issue = typeof(ApiUsersManager).GetMethod("GenerateJwtToken", BindingFlags.Instance | BindingFlags.NonPublic);

            // GenerateJwtToken is private. It takes the account, the address the token is bound
            // to, and the token's lifetime, which is one day here.
            string token = await (Task<string>)issue.Invoke(manager, new object[] { new ApiUser { ID = 7, Username = "api" }, "127.0.0.1", TimeSpan.FromDays(1) });

            Assert.True(await PassesJwtMiddleware(licenseService, token, "127.0.0.1"));
            // The same token fails when it comes from another address, and so does a token changed
            // by one appended character.
            Assert.False(await PassesJwtMiddleware(licenseService, token, "127.0.0.2"));
            Assert.False(await PassesJwtMiddleware(licenseService, token + "x", "127.0.0.1"));
        }

        /// <summary>
        /// Sends the token as a Bearer header from the given address and reports whether the
        /// middleware went on to look up the account.
        /// </summary>
        private static async Task<bool> PassesJwtMiddleware(LicenseService licenseService, string token, string ip)
        {
            var context = new DefaultHttpContext();
            context.Connection.RemoteIpAddress = IPAddress.Parse(ip);
            context.Request.Headers["Authorization"] = "Bearer " + token;
            bool next = false;
            await new JwtMiddleware(c => { next = true; return Task.CompletedTask; }, licenseService).Invoke(context);
            // In every one of these cases the middleware passes the request on, whether or not it
            // accepts the token.
            Assert.True(next);
            // The stand-in finds no account for the ID, so the user is null, but it is only looked
            // up once the token has validated for this address.
            return context.Items.ContainsKey("User");
        }

        [Fact]
        public async Task AFailingPage_RedirectsToTheErrorPage()
        {
            var context = new DefaultHttpContext();

            // The next step throws, as a failing page would.
            await new GlobalExceptionMiddleware(c => throw new InvalidOperationException("page failed")).InvokeAsync(context);

            Assert.Equal(302, context.Response.StatusCode);
            // The exception becomes a redirect to the 500 error page instead of reaching the
            // client.
            Assert.Equal("/Error/500", context.Response.Headers["Location"]);
        }

        [Fact]
        public void ContentDialogWithoutButtons_ClosesOnlyTheElementsItOpens()
        {
            // The content delegate supplies the dialog's body, as the tag helper would receive it
            // for its child content.
            var output = new TagHelperOutput("custom-content-dialog", new TagHelperAttributeList(),
                (cached, encoder) => Task.FromResult<TagHelperContent>(new DefaultTagHelperContent().SetHtmlContent("<p>Body</p>")));

            new CustomContentDialog { ModalId = "dialog" }.Process(new TagHelperContext(new TagHelperAttributeList(), new Dictionary<object, object>(), "1"), output);

            string html = output.Content.GetContent();
            Assert.Contains("<p>Body</p>", html);
            // Equal counts of opening and closing div tags show that the dialog without buttons
            // closes every element it opens.
            Assert.Equal(Regex.Matches(html, "<div").Count, Regex.Matches(html, "</div>").Count);
        }

        [Fact]
        public async Task AccountLogin_WithAnUnknownUser_ShowsTheLoginPageAgain()
        {
            // A minimal container with Identity over an in-memory database named "accounts". The
            // database is left empty, so any user who tries to log in is unknown.
            var services = new ServiceCollection();
            services.AddLogging();
            services.AddControllersWithViews();
            services.AddHttpContextAccessor();
            services.AddDbContext<TariscopeDatabaseContext>(x => x.UseInMemoryDatabase("accounts"));
            services.AddIdentity<TariscopeUser, IdentityRole>().AddEntityFrameworkStores<TariscopeDatabaseContext>();
            using var provider = services.BuildServiceProvider();
            using var scope = provider.CreateScope();
            var httpContext = new DefaultHttpContext { RequestServices = scope.ServiceProvider };
            httpContext.Connection.RemoteIpAddress = IPAddress.Loopback;
            // SignInManager reads the current request through this accessor, so the accessor must
            // point at this context before the controller tries to sign anyone in.
            scope.ServiceProvider.GetRequiredService<IHttpContextAccessor>().HttpContext = httpContext;
            var controller = new AccountController(
                scope.ServiceProvider.GetRequiredService<SignInManager<TariscopeUser>>(),
                scope.ServiceProvider.GetRequiredService<UserManager<TariscopeUser>>(),
                new AbonentUsersManager(NewLicenseService()), null)
            {
                ControllerContext = new ControllerContext { HttpContext = httpContext }
            };
            var model = new UserLoginModel { Email = "nobody@example.com", Password = "wrong" };

            var result = await controller.Login(model);

            var view = Assert.IsType<ViewResult>(result);
            // The refused login returns the same model to the login view, with a model error and
            // no cookie set.
            Assert.Same(model, view.Model);
            Assert.False(controller.ModelState.IsValid);
            Assert.False(httpContext.Response.Headers.ContainsKey("Set-Cookie"));
        }

        [Fact]
        public void UseDatabase_TakesTheLockoutTimeFromItsOwnSetting()
        {
            var services = new ServiceCollection();
            services.AddLogging();
            services.AddDbContext<TariscopeDatabaseContext>(x => x.UseInMemoryDatabase("lockout"));
            services.AddIdentity<TariscopeUser, IdentityRole>().AddEntityFrameworkStores<TariscopeDatabaseContext>();
            using var provider = services.BuildServiceProvider();
            using var scope = provider.CreateScope();
            var db = scope.ServiceProvider.GetRequiredService<TariscopeDatabaseContext>();
            // The lockout keys get values that differ from each other (4 attempts, 10 minutes), so
            // a mix-up between the two settings would show in the assertions.
            db.Settings.Add(new TariscopeDatabaseSettings { Key = "Version", Value = "206" });
            db.Settings.Add(new TariscopeDatabaseSettings { Key = "WebAdmin_LockoutCount", Value = "4" });
            db.Settings.Add(new TariscopeDatabaseSettings { Key = "WebAdmin_LockoutMinutes", Value = "10" });
            db.Settings.Add(new TariscopeDatabaseSettings { Key = "WebAdmin_TempFolder", Value = Path.GetTempPath() });
            db.SaveChanges();
            var identityOptions = Options.Create(new IdentityOptions());

            // UseDatabase writes the lockout values into the given options object, which is read
            // back below.
            new Microsoft.AspNetCore.Builder.ApplicationBuilder(provider).UseDatabase(db, identityOptions);

            Assert.Equal(4, identityOptions.Value.Lockout.MaxFailedAccessAttempts);
            Assert.Equal(TimeSpan.FromMinutes(10), identityOptions.Value.Lockout.DefaultLockoutTimeSpan);
        }
    }
}
