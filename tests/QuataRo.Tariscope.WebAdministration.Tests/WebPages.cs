using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Abstractions;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.AspNetCore.Mvc.Infrastructure;
using Microsoft.AspNetCore.Mvc.ModelBinding;
using Microsoft.AspNetCore.Mvc.Rendering;
using Microsoft.AspNetCore.Mvc.ViewEngines;
using Microsoft.AspNetCore.Mvc.ViewFeatures;
using Microsoft.AspNetCore.Routing;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.FileProviders;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The server's pages rendered through its own view engine (its MVC services with the server
    /// assembly as application part and its controller routes), and the actions of a controller
    /// that no URL of the pages reaches.
    /// </summary>
    public static class WebPages
    {
        public static readonly ServiceProvider Services = BuildServices();

        private static ServiceProvider BuildServices()
        {
            var services = new ServiceCollection();
            var environment = new Environment { ContentRootPath = AppContext.BaseDirectory, WebRootPath = AppContext.BaseDirectory };
            services.AddSingleton<IWebHostEnvironment>(environment);
            services.AddSingleton(new DiagnosticListener("WebPages"));
            services.AddSingleton<DiagnosticSource>(x => x.GetRequiredService<DiagnosticListener>());
            services.AddLogging();
            services.AddControllersWithViews().AddApplicationPart(typeof(Startup).Assembly);
            // The server's controller routes (as Startup maps them), for the URLs the views build.
            services.AddSingleton<EndpointDataSource>(x =>
            {
                var routes = new Routes { ServiceProvider = x };
                routes.MapControllers();
                routes.MapControllerRoute(name: "default", pattern: "{controller=Account}/{action=Login}/{id?}");
                return new CompositeEndpointDataSource(routes.DataSources);
            });
            return services.BuildServiceProvider();
        }

        /// <summary>
        /// Finds the view at the path as the controllers do (GetView with no executing file), fails
        /// when it is missing, and renders it as their PartialView does.
        /// </summary>
        public static async Task<string> Render(string controller, string path, object model = null, Action<ViewDataDictionary> viewBag = null, object routeValues = null)
        {
            using var scope = Services.CreateScope();
            var httpContext = new DefaultHttpContext { RequestServices = scope.ServiceProvider };
            httpContext.SetEndpoint(new Endpoint(null, null, controller));
            var routeData = new RouteData(new RouteValueDictionary(routeValues) { ["controller"] = controller });
            var actionContext = new ActionContext(httpContext, routeData, new ActionDescriptor());
            var engine = scope.ServiceProvider.GetRequiredService<ICompositeViewEngine>();
            var found = engine.GetView("", path, false);
            Assert.True(found.Success, path + " is not found");
            var viewData = new ViewDataDictionary(scope.ServiceProvider.GetRequiredService<IModelMetadataProvider>(), new ModelStateDictionary()) { Model = model };
            viewBag?.Invoke(viewData);
            var tempData = scope.ServiceProvider.GetRequiredService<ITempDataDictionaryFactory>().GetTempData(httpContext);
            using var writer = new StringWriter();
            await found.View.RenderAsync(new ViewContext(actionContext, found.View, viewData, tempData, writer, new HtmlHelperOptions()));
            return writer.ToString();
        }

        /// <summary>The text of a file of the server's web root ("js/…").</summary>
        public static string WebRoot(string file) => File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "wwwroot", file));

        // A URL in markup or script: an attribute value or string literal that starts with "/" or "~/".
        private static readonly Regex Url = new Regex(@"(?<=[""'`=(]\s*)~?(/[A-Za-z][^""'`\s<>()\\]*)");

        /// <summary>
        /// The controller's actions (attribute routes, or the conventional {controller}/{action}/{id?})
        /// whose route no URL in the texts matches; a parameter segment matches any value, also an
        /// empty one, so a script's "'/X/Delete/' + id" reaches X/Delete/{ID}.
        /// </summary>
        public static string[] Unreached(string controller, IEnumerable<string> texts, params string[] exceptActions)
        {
            var urls = texts.SelectMany(t => Url.Matches(System.Net.WebUtility.HtmlDecode(t)).Select(m => m.Groups[1].Value.Split('?', '#')[0])).Distinct().ToList();
            var actions = Services.GetRequiredService<IActionDescriptorCollectionProvider>().ActionDescriptors.Items
                .OfType<ControllerActionDescriptor>().Where(a => a.ControllerName == controller && !exceptActions.Contains(a.ActionName)).ToList();
            Assert.NotEmpty(actions);
            return actions.Where(a =>
            {
                string template = a.AttributeRouteInfo?.Template ?? a.ControllerName + "/" + a.ActionName + "/{id?}";
                var pattern = new Regex("^" + string.Concat(template.Trim('/').Split('/').Select(s =>
                    s.StartsWith("{*") ? "(/.*)?" : s.StartsWith("{") ? "(/[^/]*)" + (s.Contains('?') || s.Contains('=') ? "?" : "") : "/" + Regex.Escape(s))) + "/?$", RegexOptions.IgnoreCase);
                return !urls.Any(u => pattern.IsMatch(u));
            }).Select(a => a.ActionName + " /" + (a.AttributeRouteInfo?.Template ?? a.ControllerName + "/" + a.ActionName)).Distinct().ToArray();
        }

        private class Routes : IEndpointRouteBuilder
        {
            public IServiceProvider ServiceProvider { get; set; }
            public ICollection<EndpointDataSource> DataSources { get; } = new List<EndpointDataSource>();
            public IApplicationBuilder CreateApplicationBuilder() => new ApplicationBuilder(ServiceProvider);
        }

        private class Environment : IWebHostEnvironment
        {
            public string WebRootPath { get; set; }
            public IFileProvider WebRootFileProvider { get; set; } = new NullFileProvider();
            public string ApplicationName { get; set; } = typeof(Startup).Assembly.GetName().Name;
            public IFileProvider ContentRootFileProvider { get; set; } = new NullFileProvider();
            public string ContentRootPath { get; set; }
            public string EnvironmentName { get; set; } = "Production";
        }
    }
}
