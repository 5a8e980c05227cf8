/*
 * Registers ReporterService as a singleton hosted service so the host starts and stops it with the
 * application. Maps one GET endpoint at the root that returns a plain text identification string.
 */
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Reporter.Services;
using System;

namespace QuataRo.Tariscope.WebAdministration.Reporter
{
    public class Startup
    {
        public void ConfigureServices(IServiceCollection services)
        {
            // Registered under IHostedService, so the host calls its StartAsync and StopAsync.
            services.AddSingleton<IHostedService, ReporterService>();
        }

        public void Configure(IApplicationBuilder app, IWebHostEnvironment env)
        {

            app.UseRouting();

            app.UseEndpoints(endpoints =>
            {
                endpoints.MapGet("/", async context =>
                {
                    await context.Response.WriteAsync("Tariscope Reporter microservice.");
                });
            });
        }
    }

}
