using Grpc.Core;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Server.Streamer
{
    /// <summary>
    /// Keeps the event stream of each subscribed service open; MainServer writes the events posted
    /// for that instance into it.
    /// </summary>
    public class StreamerService : Streamer.StreamerBase
    {
        private readonly MainServer mainServer;

        public StreamerService(MainServer mainServer)
        {
            this.mainServer = mainServer;
        }

        public override async Task Subscribe(SubscribeRequest request, IServerStreamWriter<Event> responseStream, ServerCallContext context)
        {
            mainServer.AddSubscriber(request.InstanceName, responseStream);

            try
            {
                // The stream stays open until the client cancels the call or disconnects.
                await Task.Delay(Timeout.Infinite, context.CancellationToken);
            }
            catch (OperationCanceledException)
            {
            }
            finally
            {
                mainServer.RemoveSubscriber(request.InstanceName, responseStream);
            }
        }
    }
}
