using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Observer.Services;

namespace QuataRo.Tariscope.WebAdministration.Observer
{
    /// <summary>
    /// ObserverService is registered as a hosted service, so the host starts and stops it together
    /// with the web app.
    /// </summary>
    public class Startup
    {
        // This method gets called by the runtime. Use this method to add services to the container.
        public void ConfigureServices(IServiceCollection services) => services.AddSingleton<IHostedService, ObserverService>();

        // This method gets called by the runtime. Use this method to configure the HTTP request pipeline.
        public void Configure(IApplicationBuilder app)
        {
            // Routing must be added before UseEndpoints.
            app.UseRouting();

            app.UseEndpoints(endpoints => { endpoints.MapGet("/", async context => await context.Response.WriteAsync("Tariscope Observer microservice.")); });
        }
    }
}
