/*
 * Builds the web application's host once per process from its Startup, with only the
 * DefaultConnection string replaced, and gives each instance a new DI scope and a
 * DefaultHttpContext with a signed-in user, the given roles and a session. Controller<T> makes
 * controllers through MVC's controller factory on that context; View and Partial check a result's
 * view name and that the view engine can find it. While an instance lives, each command
 * Microsoft.Data.SqlClient writes is recorded into Sql through DiagnosticListener, and Sent and
 * Asked read it back. Dispose ends the subscriptions and the scope, and the host stays for the
 * next instance.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Security.Claims;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Http.Features;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.AspNetCore.Mvc.ViewEngines;
using Microsoft.AspNetCore.Routing;
using Microsoft.AspNetCore.Session;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The web server's services as its Startup registers them (the host is built, not started),
    /// with only the connection string pointed at the SQL Server stand-in; controllers are made
    /// by MVC's own controller factory for one request scope.
    /// </summary>
    public sealed class WebServer : IDisposable
    {
        /// <summary>
        /// Shared by all instances; the first constructor builds it and it is never disposed, so
        /// connection strings given to later instances are not used.
        /// </summary>
        private static IHost host;
        /// <summary>
        /// One scope per instance, so scoped services behave as for a single request.
        /// </summary>
        private readonly IServiceScope scope;
        /// <summary>
        /// Appended both here and from inside the listener callback; Dispose ends them all.
        /// </summary>
        private readonly List<IDisposable> subscriptions = new List<IDisposable>();
        /// <summary>The commands sent through Microsoft.Data.SqlClient while this request lives:
        /// text (or procedure name) and "@name=value" of each parameter.</summary>
        public List<(string Text, string[] Parameters)> Sql { get; } = new List<(string, string[])>();
        public HttpContext HttpContext { get; }
        public IServiceProvider Services => scope.ServiceProvider;

        public WebServer(ServerStandIn standIn, params string[] roles)
        {
            // Locking on the type makes concurrent tests build the host only once.
            lock (typeof(WebServer))
            {
                if (host == null)
                {
                    // The default builder reads environment variables, and the double underscore
                    // maps to ConnectionStrings:DefaultConnection, so this must be set before
                    // Build.
                    Environment.SetEnvironmentVariable("ConnectionStrings__DefaultConnection", standIn.ConnectionString);
                    // Build creates the services without starting the server, so no port is
                    // opened.
                    host = Host.CreateDefaultBuilder().ConfigureWebHostDefaults(w => w.UseStartup<Startup>()).Build();
                    // What Startup.Configure's UseDatabase does when the database names no temp folder.
                    QuataRo.Tariscope.WebAdministration.Managers.Managers.TempPathManager.ConfigureRootFolder(System.IO.Path.GetTempPath());
                }
            }
            scope = host.Services.CreateScope();
            // RequestServices points at this scope, so services taken from the context come from
            // the same scope as Services.
            HttpContext = new DefaultHttpContext { RequestServices = scope.ServiceProvider };
            HttpContext.Request.Scheme = "http";
            HttpContext.Request.Host = new HostString("localhost");
            // Scheme, host and a loopback address give URL generation and any address-based code
            // values to work with.
            HttpContext.Connection.RemoteIpAddress = System.Net.IPAddress.Loopback;
            // A new NameIdentifier for each instance keeps users apart between instances.
            var claims = new[] { new Claim(ClaimTypes.Name, "admin@example.com"), new Claim(ClaimTypes.NameIdentifier, Guid.NewGuid().ToString()) };
            // Giving an authentication type makes the identity count as authenticated.
            var identity = new ClaimsIdentity(claims, "Identity.Application");
            foreach (string role in roles) identity.AddClaim(new Claim(ClaimTypes.Role, role));
            HttpContext.User = new ClaimsPrincipal(identity);
            // A new session key, 30 minutes idle time, a 1-minute I/O timeout, a session that can
            // always be established, and a new-key flag, all over the cache Startup registers.
            var session = new DistributedSession(scope.ServiceProvider.GetRequiredService<Microsoft.Extensions.Caching.Distributed.IDistributedCache>(),
                Guid.NewGuid().ToString(), TimeSpan.FromMinutes(30), TimeSpan.FromMinutes(1), () => true,
                Microsoft.Extensions.Logging.Abstractions.NullLoggerFactory.Instance, true);
            // Without this feature, HttpContext.Session would throw.
            HttpContext.Features.Set<ISessionFeature>(new SessionFeature { Session = session });
            // Services that read IHttpContextAccessor see this context.
            scope.ServiceProvider.GetRequiredService<IHttpContextAccessor>().HttpContext = HttpContext;
            // AllListeners calls back for each listener that exists now or appears later, so the
            // SqlClient listener is caught whenever it is created.
            subscriptions.Add(DiagnosticListener.AllListeners.Subscribe(new Observer<DiagnosticListener>(listener =>
            {
                if (listener.Name == "SqlClientDiagnosticListener")
                    subscriptions.Add(listener.Subscribe(new Observer<KeyValuePair<string, object>>(e =>
                    {
                        // Only the event before a command is sent is kept; its payload's Command
                        // property is read by reflection.
                        if (e.Key != "Microsoft.Data.SqlClient.WriteCommandBefore") return;
                        var command = (Microsoft.Data.SqlClient.SqlCommand)e.Value.GetType().GetProperty("Command").GetValue(e.Value);
                        // Callbacks can come from other threads, hence the lock. Each parameter
                        // becomes name without "@" plus "=" plus its invariant-culture value, so
                        // @ID holding 5 gives "ID=5" and a null value gives "ID=". Each live
                        // instance records every SqlClient command in the process.
                        lock (Sql) Sql.Add((command.CommandText, command.Parameters.Cast<Microsoft.Data.SqlClient.SqlParameter>()
                            .Select(x => x.ParameterName.TrimStart('@') + "=" + Convert.ToString(x.Value, System.Globalization.CultureInfo.InvariantCulture)).ToArray()));
                    })));
            })));
        }

        /// <summary>The parameters of the first command with this text (or procedure name).</summary>
        public string[] Sent(string text)
        {
            lock (Sql)
            {
                // FirstOrDefault on a tuple list yields a tuple with null Text when nothing
                // matches, which the assertion catches.
                var found = Sql.FirstOrDefault(x => x.Text == text);
                // The failure message lists every text sent, in order.
                Assert.True(found.Text != null, "not sent: " + text + "; sent: " + string.Join(" | ", Sql.Select(x => x.Text)));
                return found.Parameters;
            }
        }

        /// <summary>
        /// Adapts a delegate to IObserver; completion and errors are ignored.
        /// </summary>
        private sealed class Observer<T> : IObserver<T>
        {
            private readonly Action<T> next;
            public Observer(Action<T> next) => this.next = next;
            public void OnNext(T value) => next(value);
            public void OnCompleted() { }
            public void OnError(Exception error) { }
        }

        /// <summary>The controller as MVC makes it for a request routed to it.</summary>
        public T Controller<T>(string action = "Index") where T : Controller
        {
            var routeData = new RouteData();
            // T's name must end in "Controller": ReportingController gives "Reporting", and a name
            // shorter than the suffix throws.
            routeData.Values["controller"] = typeof(T).Name.Substring(0, typeof(T).Name.Length - "Controller".Length);
            routeData.Values["action"] = action;
            // The factory activates the controller from ControllerTypeInfo; the names make it look
            // routed to this action.
            var descriptor = new ControllerActionDescriptor
            {
                ControllerTypeInfo = typeof(T).GetTypeInfo(),
                ControllerName = (string)routeData.Values["controller"],
                ActionName = action
            };
            var context = new ControllerContext(new ActionContext(HttpContext, routeData, descriptor));
            // The controller's dependencies are resolved from this instance's scope.
            return (T)Services.GetRequiredService<IControllerFactory>().CreateController(context);
        }

        /// <summary>The view a result names, found by the server's view engine for the controller.</summary>
        public ViewResult View(Controller controller, IActionResult result, string name)
        {
            var view = Assert.IsType<ViewResult>(result);
            // A result with no view name uses the action's name, as MVC does.
            Find(controller, view.ViewName ?? controller.ControllerContext.ActionDescriptor.ActionName, name, true);
            return view;
        }

        public PartialViewResult Partial(Controller controller, IActionResult result, string name)
        {
            var view = Assert.IsType<PartialViewResult>(result);
            Find(controller, view.ViewName ?? controller.ControllerContext.ActionDescriptor.ActionName, name, false);
            return view;
        }

        private void Find(Controller controller, string actual, string name, bool isMainPage)
        {
            Assert.Equal(name, actual);
            var engine = Services.GetRequiredService<ICompositeViewEngine>();
            // A path starting with "~" or "/" is looked up as is; a bare name is searched in the
            // controller's view locations. isMainPage is true for views and false for partials.
            var found = name.StartsWith("~") || name.StartsWith("/")
                ? engine.GetView(null, name, isMainPage)
                : engine.FindView(controller.ControllerContext, name, isMainPage);
            Assert.True(found.Success, "view not found: " + name);
        }

        /// <summary>The JSON a result holds, as the server writes it (names kept as in C#).</summary>
        public static string Json(IActionResult result) => Newtonsoft.Json.JsonConvert.SerializeObject(Assert.IsType<JsonResult>(result).Value);

        /// <summary>True when a stored procedure of this name was asked for (its parameters are
        /// read from the server before it is called).</summary>
        public bool Asked(string procedure)
        {
            // Matches the "procedure_name=..." string the recorder builds, so asking for procedure
            // X looks for a parameter procedure_name with value X.
            lock (Sql) return Sql.Any(x => x.Parameters.Contains("procedure_name=" + procedure));
        }


        public void Dispose()
        {
            // Subscriptions end first, so no command is recorded into Sql after the scope is gone.
            subscriptions.ForEach(x => x.Dispose());
            scope.Dispose();
        }
    }
}
