/*
 * Renders views whose names are built at run time or fixed in controller source, through the
 * shared WebPages services and the server's view engine. Names come from the code's own lists:
 * loaded dashboard widgets and their config types, parser names, and observer data source names.
 * Each name is turned into a configuration type, an instance of that type is created, and it is
 * rendered as the model. One test scans every controller source file for View and PartialView
 * calls with a literal name and checks that each name is found as MVC finds it. Another checks
 * that the device configuration view does not echo a stored password.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Abstractions;
using Microsoft.AspNetCore.Mvc.ModelBinding;
using Microsoft.AspNetCore.Mvc.Rendering;
using Microsoft.AspNetCore.Mvc.ViewEngines;
using Microsoft.AspNetCore.Mvc.ViewFeatures;
using Microsoft.AspNetCore.Routing;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.FileProviders;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Dashboard.Managers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The views whose names the controllers build at run time, looked up and rendered through the
    /// server's own view engine (its MVC services with the server assembly as application part), for
    /// every name the code's own lists give.
    /// </summary>
    public class RunTimeViewsTests
    {
        /// <summary>
        /// All tests share the one provider held by WebPages, so they use the same MVC services and
        /// application parts.
        /// </summary>
        private static ServiceProvider Services => WebPages.Services;

        /// <summary>
        /// routeValues become the request's route data, which the views use to build links and form
        /// actions.
        /// </summary>
        private static Task<string> Render(string controller, object routeValues, string path, object model, Action<ViewDataDictionary> viewBag = null)
            => WebPages.Render(controller, path, model, viewBag, routeValues);

        [Fact]
        public async Task EveryDashboardWidgetAndItsSettings_HaveAView()
        {
            var manager = new WidgetsManager();
            foreach (var widget in WidgetFactory.LoadWidgets())
            {
                // Each widget view is named after the widget's type and rendered with route values
                // ID and the widget's UID.
                var html = await Render("Dashboard", new { ID = 5, UID = widget.GetUID() }, $"~/Views/Dashboard/Widgets/{widget.GetType().Name}.cshtml", widget);
                Assert.False(string.IsNullOrWhiteSpace(html), widget.GetType().Name);
                if (widget.HasConfiguration)
                {
                    // Config types have to be creatable with no arguments, because Activator
                    // creates an instance of each one as the model.
                    var config = Activator.CreateInstance(manager.GetTypeOfWidgetConfig(widget.GetUID()));
                    await Render("Dashboard", new { ID = 5, UID = widget.GetUID() }, $"~/Views/Dashboard/WidgetsConfigs/{config.GetType().Name}.cshtml", config);
                }
            }
        }

        [Fact]
        public async Task EveryParserConfiguration_HasAViewThatPostsItsFields()
        {
            var names = ParsersFactory.GetParsers(false).Select(x => x.PBXName).ToList();
            Assert.Contains("Cisco CallManager", names);
            foreach (var name in names)
            {
                var type = DevicesManager.GET_PBX_CONFIG_TYPE(name);
                // DevicesManager itself comes back when a parser has no configuration type, so
                // such parsers are skipped.
                if (type == typeof(DevicesManager))
                    continue;
                // The view reads the parser name from ViewData, so it is set before rendering.
                var html = await Render("Devices", new { ID = 3 }, "~/Views/Devices/Configurations/" + type.Name + ".cshtml", Activator.CreateInstance(type), x => x["ParserName"] = name);
                if (type == typeof(CUCMConfiguration))
                {
                    // The form action carries the route ID and the URL-encoded parser name as the
                    // Name query value.
                    Assert.Contains("action=\"/Devices/SaveConfiguration/3?Name=Cisco%20CallManager\"", html);
                    Assert.Contains("data-field=\"PrefixAsAuthCode\"", html);
                    Assert.Contains("name=\"model\"", html);
                }
            }
        }

        [Fact]
        public async Task TCXConfigurationView_SendsNoStoredPassword()
        {
            var model = new TCXConfiguration { FQDN = "pbx.example.invalid", Username = "tariscope", Password = "Stored-3cx-pass" };
            var html = await Render("Devices", new { ID = 3 }, "~/Views/Devices/Configurations/TCXConfiguration.cshtml", model, x => x["ParserName"] = "3CX Phone System");

            Assert.Contains("value=\"tariscope\"", html);
            Assert.Contains("id=\"Password\"", html);
            // The stored password set on the model must not appear anywhere in the rendered page.
            Assert.DoesNotContain("Stored-3cx-pass", html);
        }

        /// <summary>
        /// The data sources the observer page offers, with those whose plug-ins are named among the
        /// stored data source types.
        /// </summary>
        [Fact]
        public async Task EveryObserverDataSource_HasASettingsView()
        {
            // Names come both from the plug-ins loaded by the factory and from the public static
            // string fields of DataSourceTypes; Distinct drops the overlap.
            var names = DataSourceFactory.GetAll().Select(x => x.InterfaceName)
                .Concat(typeof(DataSourceTypes).GetFields(BindingFlags.Public | BindingFlags.Static).Select(x => (string)x.GetValue(null)))
                .Distinct().ToList();
            Assert.Contains("Radius", names);
            foreach (var name in names)
            {
                var type = ObserverServerManager.GET_OBSERVER_CONFIG_TYPE(name);
                // ObserverServerManager itself comes back for an unknown name, so each name must
                // map to a real configuration type.
                Assert.NotEqual(typeof(ObserverServerManager), type);
                await Render("Observers", new { TypeName = name, ProfileName = "main" }, $"~/Views/Observers/Configurations/{type.Name}.cshtml", Activator.CreateInstance(type));
            }
        }

        [Fact]
        public async Task PersonalAreaPhonesSearch_ShowsTheSubscribersFound()
        {
            using var scope = Services.CreateScope();
            // The controller and action route values make FindView search that controller's folder
            // and Shared.
            var actionContext = new ActionContext(new DefaultHttpContext { RequestServices = scope.ServiceProvider },
                new RouteData(new RouteValueDictionary { ["controller"] = "PersonalAreaPhones", ["action"] = "Search" }), new ActionDescriptor());
            Assert.True(scope.ServiceProvider.GetRequiredService<ICompositeViewEngine>().FindView(actionContext, "Search", false).Success);

            var model = new AbonentsDirectoryModel { Abonents = { new QuataRo.Tariscope.DAL.Abonent { FullName = "Ann Smith" } } };
            Assert.Contains("Ann Smith", await Render("PersonalAreaPhones", null, "/Views/PersonalAreaPhones/Search.cshtml", model));
        }

        /// <summary>
        /// Every view that a controller of the server returns by a fixed name, taken from the controllers'
        /// source, is found as MVC finds it: a path as it stands, a name under the controller's folder or Shared.
        /// </summary>
        [Fact]
        public void EveryFixedViewNameOfTheControllers_IsFound()
        {
            // Walks up from the test output folder until it reaches the folder holding the
            // solution file, so the source tree can be read.
            string root = AppContext.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "QuataRo.slnx"))) root = Path.GetDirectoryName(root);
            // Matches View or PartialView calls whose first argument is a string literal, followed
            // by a comma or a closing parenthesis; group 1 tells partial from full views.
            var call = new Regex(@"\b(Partial)?View\(\s*""([^""]+)""\s*[,)]");
            var missing = new List<string>();
            int count = 0;
            using var scope = Services.CreateScope();
            var engine = scope.ServiceProvider.GetRequiredService<ICompositeViewEngine>();
            foreach (var file in Directory.EnumerateFiles(Path.Combine(root, "047_QuataRoTariscopeWebAdministratio", "src"), "*.cs", SearchOption.AllDirectories))
            {
                string source = File.ReadAllText(file);
                var controller = Regex.Match(source, @"\bclass\s+(\w+)Controller\b");
                // Skips build output folders and any file that declares no class ending in
                // Controller.
                if (file.Contains("/obj/") || file.Contains("/bin/") || !controller.Success)
                    continue;
                var actionContext = new ActionContext(new DefaultHttpContext { RequestServices = scope.ServiceProvider },
                    new RouteData(new RouteValueDictionary { ["controller"] = controller.Groups[1].Value }), new ActionDescriptor());
                foreach (Match m in call.Matches(source))
                {
                    count++;
                    string name = m.Groups[2].Value;
                    bool main = !m.Groups[1].Success;
                    // GetView resolves a name given as a path; FindView resolves a bare name under
                    // the controller folder or Shared. A name counts as missing only when both
                    // fail.
                    if (!engine.GetView(null, name, main).Success && !engine.FindView(actionContext, name, main).Success)
                        missing.Add(controller.Groups[1].Value + ": " + name);
                }
            }
            // Requiring more than 200 matches guards against the regex silently matching nothing
            // and the test passing vacuously.
            Assert.True(count > 200, count.ToString());
            Assert.Empty(missing);
        }
    }
}
