using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using Grpc.Core;
using Grpc.Core.Interceptors;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Hosting.Server;
using Microsoft.AspNetCore.Hosting.Server.Features;
using Microsoft.AspNetCore.Server.Kestrel.Core;
using Microsoft.Extensions.DependencyInjection;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Server.Observers;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;

/// <summary>
/// The main server's gRPC hub (034's Hub, Streamer, Observers and Reporter services over one
/// MainServer, registered as the web server registers them) on a free loopback port, with no
/// licence key installed, so the licence check answers as it does on a machine without one. Every
/// unary call is kept with its answer, so a test sees what a service sent to the hub.
/// </summary>
public sealed class HubHost : IAsyncDisposable
{
    public sealed class Recorder : Interceptor
    {
        public readonly ConcurrentQueue<(string Method, object Request, object Response)> Calls = new();

        public override async Task<TResponse> UnaryServerHandler<TRequest, TResponse>(TRequest request, ServerCallContext context, UnaryServerMethod<TRequest, TResponse> continuation)
        {
            var response = await continuation(request, context);
            Calls.Enqueue((context.Method.Substring(context.Method.LastIndexOf('/') + 1), request, response));
            return response;
        }

        /// <summary>The first call to the method within the time, or null.</summary>
        public (TRequest Request, object Response)? Wait<TRequest>(string method, int milliseconds = 15000)
        {
            for (var until = DateTime.Now.AddMilliseconds(milliseconds); DateTime.Now < until; System.Threading.Thread.Sleep(50))
            {
                foreach (var call in Calls)
                    if (call.Method == method)
                        return ((TRequest)call.Request, call.Response);
            }
            return null;
        }
    }

    private readonly WebApplication app;
    public string Url { get; }
    public MainServer MainServer => app.Services.GetRequiredService<MainServer>();
    public Recorder Received => app.Services.GetRequiredService<Recorder>();

    private HubHost(WebApplication app, string url)
    {
        this.app = app;
        Url = url;
    }

    public static async Task<HubHost> StartAsync()
    {
        var builder = WebApplication.CreateBuilder();
        builder.WebHost.ConfigureKestrel(k => k.Listen(IPAddress.Loopback, 0, o => o.Protocols = HttpProtocols.Http2));
        builder.Services.AddSingleton<Recorder>();
        builder.Services.AddGrpc(o => o.Interceptors.Add<Recorder>());
        builder.Services.AddDistributedMemoryCache();
        builder.Services.AddSingleton<HardwareIdentityService>();
        builder.Services.AddSingleton<LicenseService>();
        builder.Services.AddSingleton<MainServer>();
        builder.Services.AddSingleton<ObserverManager>();
        var app = builder.Build();
        app.MapGrpcService<HubService>();
        app.MapGrpcService<StreamerService>();
        app.MapGrpcService<ObserversService>();
        app.MapGrpcService<ReporterService>();
        await app.StartAsync();
        string url = app.Services.GetRequiredService<IServer>().Features.Get<IServerAddressesFeature>().Addresses.First();
        return new HubHost(app, url);
    }

    /// <summary>The first mail a service sent to the hub, which with no licence key refuses it.</summary>
    public SendEmailReuest Mail(int milliseconds = 15000)
    {
        var call = Received.Wait<SendEmailReuest>("SendEmail", milliseconds);
        Xunit.Assert.NotNull(call);
        Xunit.Assert.Equal(QuataRo.Tariscope.WebAdministration.Server.ErrorType.InvalidLicense, ((SendEmailResponse)call.Value.Response).Error);
        return call.Value.Request;
    }

    public async ValueTask DisposeAsync()
    {
        await app.StopAsync();
        await app.DisposeAsync();
    }
}
