using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.AspNetCore.Mvc.Infrastructure;
using Microsoft.AspNetCore.TestHost;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>Where the server sends a user: the sign-in's redirect and the redirects its controllers name.</summary>
    [Collection("SqlServer")]
    public class NavigationTests
    {
        private readonly ServerStandIn standIn;

        public NavigationTests(ServerStandIn standIn) => this.standIn = standIn;

        /// <summary>
        /// The server's whole pipeline (Startup, with the database initializer's default administrator
        /// in the stand-in): the administrator signs in and the page the sign-in sends him to is
        /// routed to its controller (not replayed on the not-found page), whose licence gate (no key here) sends him on to the licence page.
        /// </summary>
        [Fact]
        public async Task DefaultAdministratorSignsIn_AndIsSentToAPageOfTheServer()
        {
            Environment.SetEnvironmentVariable("ConnectionStrings__DefaultConnection", standIn.ConnectionString);
            using var host = await Host.CreateDefaultBuilder().ConfigureWebHostDefaults(w => w.UseStartup<Startup>().UseTestServer()).StartAsync();
            var client = host.GetTestClient();

            var login = await client.GetAsync("/Account/Login");
            string page = await login.Content.ReadAsStringAsync();
            string token = Regex.Match(page, @"name=""__RequestVerificationToken"" type=""hidden"" value=""([^""]+)""").Groups[1].Value;
            var cookies = new List<string>(login.Headers.GetValues("Set-Cookie").Select(c => c.Split(';')[0]));
            var post = new HttpRequestMessage(HttpMethod.Post, "/Account/Login")
            {
                Content = new FormUrlEncodedContent(new Dictionary<string, string>
                {
                    ["Email"] = "webadmin@portal.example", ["Password"] = "111111", ["__RequestVerificationToken"] = token
                })
            };
            post.Headers.Add("Cookie", string.Join("; ", cookies));
            var signedIn = await client.SendAsync(post);
            Assert.Equal(HttpStatusCode.Redirect, signedIn.StatusCode);
            cookies.AddRange(signedIn.Headers.GetValues("Set-Cookie").Select(c => c.Split(';')[0]));

            // The not-found middleware replays a request that no route takes on the error page and
            // keeps its path in "originalPath".
            var landed = await host.GetTestServer().SendAsync(c =>
            {
                c.Request.Method = "GET";
                c.Request.Path = signedIn.Headers.Location.OriginalString;
                c.Request.Headers["Cookie"] = string.Join("; ", cookies);
            });

            Assert.False(landed.Items.ContainsKey("originalPath"), "not found: " + signedIn.Headers.Location);
            Assert.Equal(302, landed.Response.StatusCode);
            Assert.EndsWith("/License/BadKey", landed.Response.Headers.Location.ToString());
            await host.StopAsync();
        }

        /// <summary>Every RedirectToAction of the server's controllers that names an action and a controller names one that exists.</summary>
        [Fact]
        public void EveryRedirectToActionOfTheControllers_NamesAnAction()
        {
            string root = AppContext.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "QuataRo.slnx"))) root = Path.GetDirectoryName(root);
            var actions = WebPages.Services.GetRequiredService<IActionDescriptorCollectionProvider>().ActionDescriptors.Items
                .OfType<ControllerActionDescriptor>().Select(a => a.ControllerName + "." + a.ActionName).ToHashSet();
            var redirects = Directory.EnumerateFiles(Path.Combine(root, "047_QuataRoTariscopeWebAdministratio", "src"), "*Controller*.cs", SearchOption.AllDirectories)
                .SelectMany(f => Regex.Matches(File.ReadAllText(f), @"RedirectToAction\(\s*""(\w+)""\s*,\s*""(\w+)""\s*\)").Select(m => m.Groups[2].Value + "." + m.Groups[1].Value))
                .ToList();
            Assert.Contains("Dashboard.Index", redirects);
            Assert.Contains("IssueType.Settings", redirects);
            Assert.Empty(redirects.Where(r => !actions.Contains(r)));
        }
    }
}
