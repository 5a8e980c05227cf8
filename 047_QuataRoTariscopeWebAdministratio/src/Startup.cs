/*
 * Configures the ASP.NET Core application that Program hosts. ConfigureServices registers the
 * database steps, cookie login, session backed by an in-process cache, MVC with a global
 * LanguageFilter, gRPC, a progressive web app service worker, and the project's own services,
 * licensing, filters and hosted services. Configure builds the request pipeline in a fixed order.
 * Error and not-found handling come first, then HTTPS, a blocking license step, database setup and
 * static files. After those come routing, authentication, authorization, session and the JWT and
 * abonent middlewares, ahead of four gRPC services and the default MVC route. Once the pipeline is
 * built, it logs the OS, the OS user, the SQL login and the root folder.
 */
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Http.Features;
using Microsoft.AspNetCore.Identity;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Options;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Middlewares;
using System;
using System.IO;
using System.Runtime.InteropServices;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;
using System.Text.Json;
using Microsoft.AspNetCore.Mvc;
using WebEssentials.AspNetCore.Pwa;
using QuataRo.Tariscope.WebAdministration.Server.Observers;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;

namespace QuataRo.Tariscope.WebAdministration
{
    public class Startup
    {
        public Startup(IWebHostEnvironment env)
        {
            // Configuration comes from the hosting environment, separate from the configuration
            // Program builds for Kestrel.
            Configuration = env.LoadTariscopeConfiguration();
        }
        public IConfigurationRoot Configuration { get; }
        public void ConfigureServices(IServiceCollection services)
        {
            services
                .AttachDatabase()
                .UpgradeDatabase()
                .AddDatabase();
            services
                .ConfigureApplicationCookie(z =>
                {
                    z.LoginPath = "/Account/Login";
                    z.AccessDeniedPath = "/Account/AccessDenied";
                    z.Cookie.Name = "QuataRo.WebAdministration";
                    z.Cookie.HttpOnly = true;
                });
            services.AddSingleton<IHttpContextAccessor, HttpContextAccessor>();
            services.AddTariscopeServices();
            services.AddLicense();
            services.AddTariscopeFilters();
            services.AddTariscopeHostedServices();
            services.AddGrpc();

            services.Configure<FormOptions>(x =>
            {
                // ValueLengthLimit caps a single form value and MultipartBodyLengthLimit caps the
                // whole multipart body; both are set to int.MaxValue (2,147,483,647 bytes), so
                // form parsing will not reject large uploads. Kestrel's own request body limit is
                // a separate setting.
                x.ValueLengthLimit = int.MaxValue;
                x.MultipartBodyLengthLimit = 2147483647; //long ~ 2048 Mb
            });

            services.AddDistributedMemoryCache();
            // Session needs an IDistributedCache, which AddDistributedMemoryCache provides in
            // process. Session data is therefore lost on restart and not shared between instances,
            // and a session expires after 30 idle minutes.
            services.AddSession(options =>
            {
                options.IdleTimeout = TimeSpan.FromMinutes(30);
                options.Cookie.HttpOnly = true;
            });


            services
                .AddControllersWithViews()
                    .AddJsonOptions(x =>
                    {
                        // A null naming policy keeps JSON property names exactly as declared in C#
                        // instead of camelCasing them, so client scripts must use the same casing.
                        x.JsonSerializerOptions.PropertyNamingPolicy = null;
                    });
            services
                .AddMvc(x =>
                {
                    x.Filters.Add(new LanguageFilter()); //For locale/time zone
                });

            // need security for support service-worker        

            services.AddProgressiveWebApp(new PwaOptions
            {
                Strategy = ServiceWorkerStrategy.NetworkFirst,
                WebManifestCacheControlMaxAge = 1,
                ServiceWorkerCacheControlMaxAge = 1,
                AllowHttp = true,
                CacheId= "20210209"
            },"manifest.json");
            services.ConfigureAuthorization();
        }
        public void Configure(IApplicationBuilder app, IWebHostEnvironment env, IOptions<IdentityOptions> identityOptions, TariscopeDatabaseContext db, SQLManager sql)
        {
            // Development shows the detailed exception page, and every other environment gets
            // GlobalExceptionMiddleware. Either one is registered first so that it wraps every
            // later middleware and endpoint.
            if (env.IsDevelopment())
            {
                app.UseDeveloperExceptionPage();
            }
            else
            {
                app.UseMiddleware<GlobalExceptionMiddleware>();
            }

            app.UseMiddleware<NotFoundMiddleware>();

            app.UseExcelPackage();
            app.UseHttps(env, Configuration);
            // Wait blocks startup until the async license step finishes. An exception from it
            // surfaces wrapped in an AggregateException and stops Configure before the remaining
            // middleware is added.
            app.UseLicense(db, sql).Wait();
            app.UseDatabase(db, identityOptions);
            // Static files are served before routing and authentication, so requests that hit a
            // file skip the login checks.
            app.UseStaticFiles();


            app.UseRouting();
            // Authentication must sit after UseRouting and before UseAuthorization, and both must
            // come before UseEndpoints, for endpoint authorization metadata to be applied.
            app.UseAuthentication();
            app.UseAuthorization();
            // Session comes after authentication, so everything later in the pipeline, including
            // the JWT and abonent middlewares, runs with both the signed-in user and session state
            // available.
            app.UseSession();
            app.UseKestrelLogger();
            app.UseMiddleware<JwtMiddleware>();
            app.UseMiddleware<AbonentsMiddleware>();
            app.UseEndpoints(endpoints =>
            {
                endpoints.MapGrpcService<HubService>();
                endpoints.MapGrpcService<StreamerService>();
                endpoints.MapGrpcService<ObserversService>();
                endpoints.MapGrpcService<ReporterService>();
                // A request to / maps to the Account controller's Login action, because missing
                // segments take their defaults.
                endpoints.MapControllerRoute(name: "default", pattern: "{controller=Account}/{action=Login}/{id?}");

            });
            Logger.Status("OS: " + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? "Windows" : "Linux"));
            Logger.Status("OS user: " + Environment.UserDomainName + "\\" + Environment.UserName);
            // Parsed only to describe the SQL login in the log; a malformed connection string
            // throws here.
            var connectionString = new Microsoft.Data.SqlClient.SqlConnectionStringBuilder(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);

            // Integrated security logs "OS User", the sa login logs "System Administrator", and
            // any other login logs its user ID.
            Logger.Status("SQL user: " + (connectionString.IntegratedSecurity ? "OS User": (connectionString.UserID == "sa"? "System Administrator": connectionString.UserID)));
            // Only the last two segments of the root path are logged; for example, /opt/app/web
            // becomes ~/app/web.
            Logger.Status("Root folder: ~/" 
                + new DirectoryInfo(Settings.TariscopeSettings.Paths.Root)?.Parent?.Name
                + "/" + new DirectoryInfo(Settings.TariscopeSettings.Paths.Root).Name);
            Logger.Status($"Application will start in {env.EnvironmentName} environment.");
        }        
    }
}
