using Grpc.Core;
using QuataRo.Tariscope.WebAdministration.Server.Events;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Server.Streamer
{
    /// <summary>
    /// Client side of the event stream: subscribes a service under its instance name and raises
    /// OnEvent for each event the main server sends.
    /// </summary>
    public class Subscriber
    {
        private readonly Streamer.StreamerClient Client;
        private CancellationTokenSource Cancel;

        public event EventHandler<PostEnvetArgsHandler> OnEvent;

        public Subscriber(Streamer.StreamerClient Client)
        {
            this.Client = Client;
        }

        /// <summary>
        /// Reads the stream until it ends, Token is cancelled or Unsubscribe is called.
        /// </summary>
        public async Task Subscribe(string InstanceName, CancellationToken Token)
        {
            Cancel = CancellationTokenSource.CreateLinkedTokenSource(Token);
            var token = Cancel.Token;

            try
            {
                using (var call = Client.Subscribe(new SubscribeRequest { InstanceName = InstanceName }, cancellationToken: token))
                {
                    await foreach (var item in call.ResponseStream.ReadAllAsync(token))
                    {
                        OnEvent?.Invoke(this, new PostEnvetArgsHandler(item));
                    }
                }
            }
            catch (RpcException ex) when (ex.StatusCode == StatusCode.Cancelled)
            {
            }
            catch (OperationCanceledException)
            {
            }
        }

        public void Unsubscribe()
        {
            Cancel?.Cancel();
        }
    }
}
