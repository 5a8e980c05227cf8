/*
 * Registers SchedulerService as a singleton hosted service, so the host starts and stops it with
 * the application. It maps one GET endpoint at the root that answers with fixed text, which can be
 * used to check that the service is up.
 */
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Scheduler.Services;
using Microsoft.Extensions.Configuration;
using System;

namespace QuataRo.Tariscope.WebAdministration.Scheduler
{
    public class Startup
    {
        public void ConfigureServices(IServiceCollection services)
        {
            services.AddSingleton<IHostedService, SchedulerService>();
        }

        public void Configure(IApplicationBuilder app, IWebHostEnvironment env)
        {
            app.UseRouting();
            app.UseEndpoints(endpoints =>
            {
                // This is the only mapped endpoint, so any other path falls through the pipeline
                // and gets a 404.
                endpoints.MapGet("/", async context =>
                {
                    await context.Response.WriteAsync("Tariscope Scheduler microservice.");
                });
            });
            
        }
    }
}
