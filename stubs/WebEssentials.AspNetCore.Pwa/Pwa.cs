// Stand-in for the WebEssentials.AspNetCore.PWA package (not served): registers the web manifest
// and a service worker for the site, with the options the web server sets.
using System;
using System.IO;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.DependencyInjection;

namespace WebEssentials.AspNetCore.Pwa
{
    /// <summary>How the service worker answers a request.</summary>
    public enum ServiceWorkerStrategy
    {
        CacheFirstSafe,
        CacheFingerprinted,
        Minimal,
        NetworkFirst,
        CacheFirst,
    }

    /// <summary>Options of the progressive web app.</summary>
    public class PwaOptions
    {
        public ServiceWorkerStrategy Strategy { get; set; } = ServiceWorkerStrategy.CacheFirstSafe;
        public int WebManifestCacheControlMaxAge { get; set; }
        public int ServiceWorkerCacheControlMaxAge { get; set; }
        public bool AllowHttp { get; set; }
        public string CacheId { get; set; } = "v1.0";
        public string OfflineRoute { get; set; } = "/offline.html";
        /// <summary>
        /// Both flags are only stored in this stub, whereas the package uses them to decide whether
        /// to add the service worker registration script and the manifest link to pages.
        /// </summary>
        public bool RegisterServiceWorker { get; set; } = true;
        public bool RegisterWebmanifest { get; set; } = true;
    }

    public static class ServiceCollectionExtensions
    {
        /// <summary>
        /// Serves <c>/manifest.webmanifest</c> from the given file of the web root and
        /// <c>/serviceworker</c> as a script that follows <see cref="PwaOptions.Strategy"/>.
        /// </summary>
        public static IServiceCollection AddProgressiveWebApp(this IServiceCollection services, PwaOptions options, string manifestFileName = "manifest.json")
        {
            services.AddSingleton(options);
            services.AddTransient<IStartupFilter>(_ => new PwaStartupFilter(options, manifestFileName));
            return services;
        }
    }

    internal class PwaStartupFilter : IStartupFilter
    {
        private readonly PwaOptions options;
        private readonly string manifestFileName;

        public PwaStartupFilter(PwaOptions options, string manifestFileName)
        {
            this.options = options;
            this.manifestFileName = manifestFileName;
        }

        public Action<IApplicationBuilder> Configure(Action<IApplicationBuilder> next)
        {
            return app =>
            {
                var env = app.ApplicationServices.GetRequiredService<IWebHostEnvironment>();
                app.Use(async (context, nextMiddleware) =>
                {
                    var path = context.Request.Path;
                    if (!options.AllowHttp && !context.Request.IsHttps && (path == "/manifest.webmanifest" || path == "/serviceworker"))
                    {
                        context.Response.StatusCode = StatusCodes.Status404NotFound;
                        return;
                    }
                    if (path == "/manifest.webmanifest")
                    {
                        var file = env.WebRootFileProvider.GetFileInfo(manifestFileName);
                        if (!file.Exists)
                        {
                            context.Response.StatusCode = StatusCodes.Status404NotFound;
                            return;
                        }
                        context.Response.ContentType = "application/manifest+json; charset=utf-8";
                        context.Response.Headers["Cache-Control"] = "max-age=" + options.WebManifestCacheControlMaxAge;
                        using var stream = file.CreateReadStream();
                        await stream.CopyToAsync(context.Response.Body);
                        return;
                    }
                    if (path == "/serviceworker")
                    {
                        context.Response.ContentType = "application/javascript; charset=utf-8";
                        context.Response.Headers["Cache-Control"] = "max-age=" + options.ServiceWorkerCacheControlMaxAge;
                        await context.Response.WriteAsync(ServiceWorkerScript());
                        return;
                    }
                    await nextMiddleware();
                });
                next(app);
            };
        }

        private string ServiceWorkerScript()
        {
            var cache = "'" + options.CacheId.Replace("'", "") + "'";
            // Only NetworkFirst gets its own script here. Every other strategy answers from the
            // cache or the network without storing responses, and OfflineRoute is never used,
            // whereas the package sends a separate script for each strategy.
            var fetch = options.Strategy == ServiceWorkerStrategy.NetworkFirst
                ? "e.respondWith(fetch(e.request).then(function(r){var c=r.clone();caches.open(" + cache + ").then(function(x){x.put(e.request,c);});return r;}).catch(function(){return caches.match(e.request);}));"
                : "e.respondWith(caches.match(e.request).then(function(r){return r||fetch(e.request);}));";
            return "self.addEventListener('fetch',function(e){if(e.request.method!=='GET'){return;}" + fetch + "});";
        }
    }
}
