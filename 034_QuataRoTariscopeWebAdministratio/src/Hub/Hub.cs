#pragma warning disable 0414, 1591

#region Designer generated code

using grpc = global::Grpc.Core;

namespace QuataRo.Tariscope.WebAdministration.Server.Hub
{
    /// <summary>
    /// Static holder for the Hub contract: method descriptors, server base class, client and
    /// binders. Calls are matched by path string, not by C# type, so client and server must agree
    /// on every name and message type declared here.
    /// </summary>
    public static class Hub
    {
        /// <summary>
        /// Package and service name from the proto. Each call travels as "/hub.Hub/&lt;Method&gt;",
        /// e.g. "/hub.Hub/Ping". If the peer uses a different name, every call fails with
        /// StatusCode.Unimplemented.
        /// </summary>
        static readonly string __ServiceName = "hub.Hub";

        /// <summary>
        /// Shared serializer for every marshaller below. Messages that support buffer writing go
        /// straight into the transport buffer. Other messages are first copied into a byte array.
        /// </summary>
        static void __Helper_SerializeMessage(global::Google.Protobuf.IMessage message, grpc::SerializationContext context)
        {
            // The choice is made per message instance, so both paths must produce the same bytes.
            if (message is global::Google.Protobuf.IBufferMessage)
            {
                // Giving the size before asking for the writer lets the transport allocate once
                // instead of growing and copying. CalculateSize walks the whole message once.
                context.SetPayloadLength(message.CalculateSize());
                // Writes into the buffer handed out by the context, so no intermediate array is
                // allocated.
                global::Google.Protobuf.MessageExtensions.WriteTo(message, context.GetBufferWriter());
                // Complete with no argument ends the write made through the buffer writer. Without
                // it the payload is never finished.
                context.Complete();
                // Return here so the fallback below does not complete the context a second time.
                return;
            }
            // Fallback path. It allocates one array the size of the whole message and hands it
            // over in a single step.
            context.Complete(global::Google.Protobuf.MessageExtensions.ToByteArray(message));
        }

        /// <summary>
        /// The runtime keeps one copy of this class per message type, so the reflection check below
        /// runs once per T, not on every call.
        /// </summary>
        static class __Helper_MessageCache<T>
        {
            /// <summary>
            /// True when T can be parsed from a ReadOnlySequence without first gathering the
            /// payload into one array.
            /// </summary>
            public static readonly bool IsBufferMessage = global::System.Reflection.IntrospectionExtensions.GetTypeInfo(typeof(global::Google.Protobuf.IBufferMessage)).IsAssignableFrom(typeof(T));
        }

        /// <summary>
        /// Shared deserializer. It picks the parse path from the cached per-type check, and the
        /// parser must belong to T.
        /// </summary>
        static T __Helper_DeserializeMessage<T>(grpc::DeserializationContext context, global::Google.Protobuf.MessageParser<T> parser) where T : global::Google.Protobuf.IMessage<T>
        {
            // Read from the per-type cache, so no reflection happens on the receive path.
            if (__Helper_MessageCache<T>.IsBufferMessage)
            {
                // Parses the received segments where they lie, without a contiguous copy.
                return parser.ParseFrom(context.PayloadAsReadOnlySequence());
            }
            // Copies the whole payload into a new array first. This costs one allocation the size
            // of the payload per message.
            return parser.ParseFrom(context.PayloadAsNewBuffer());
        }

        /// <summary>
        /// One marshaller per message type, all built on the two helpers above. The parser named in
        /// each must match the type argument, or replies are read as the wrong message.
        /// </summary>
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest> __Marshaller_hub_RegisterRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse> __Marshaller_hub_RegisterResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest> __Marshaller_hub_UnregisterRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest.Parser));
        /// <summary>
        /// Unregister replies with the well-known Empty message, so the call carries no data back
        /// beyond its status.
        /// </summary>
        static readonly grpc::Marshaller<global::Google.Protobuf.WellKnownTypes.Empty> __Marshaller_google_protobuf_Empty = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::Google.Protobuf.WellKnownTypes.Empty.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest> __Marshaller_hub_PingRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse> __Marshaller_hub_PingResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest> __Marshaller_hub_ConnectionStringRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse> __Marshaller_hub_ConnectionStringResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse.Parser));
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest> __Marshaller_hub_SendEmailReuest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest.Parser));
        /// <summary>
        /// SendEmailResponse is shared. Both SendEmail and SendEmailWithAttachments reply with it,
        /// so a change to it affects both.
        /// </summary>
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> __Marshaller_hub_SendEmailResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse.Parser));
        /// <summary>
        /// The attachments request has its own marshaller but reuses the SendEmailResponse
        /// marshaller for the reply.
        /// </summary>
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest> __Marshaller_hub_SendEmailWithAttachmentsReuest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest.Parser));
        /// <summary>
        /// Each LogUploadRequest is one item of the client stream sent by UploadLog.
        /// </summary>
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest> __Marshaller_hub_LogUploadRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest.Parser));
        /// <summary>
        /// The single reply that ends an UploadLog call.
        /// </summary>
        static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse> __Marshaller_hub_LogUploadResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse.Parser));

        /// <summary>
        /// Unary: one request, one reply. The name string becomes part of the call path and must
        /// match the rpc name in the proto exactly, including case.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse> __Method_Register = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse>(
            grpc::MethodType.Unary,
            __ServiceName,
            "Register",
            __Marshaller_hub_RegisterRequest,
            __Marshaller_hub_RegisterResponse);

        /// <summary>
        /// Unregister returns Empty, so a caller learns the outcome only from the call status.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest, global::Google.Protobuf.WellKnownTypes.Empty> __Method_Unregister = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest, global::Google.Protobuf.WellKnownTypes.Empty>(
            grpc::MethodType.Unary,
            __ServiceName,
            "Unregister",
            __Marshaller_hub_UnregisterRequest,
            __Marshaller_google_protobuf_Empty);

        /// <summary>
        /// Ping is unary. Each ping is a separate call with its own deadline and status.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse> __Method_Ping = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse>(
            grpc::MethodType.Unary,
            __ServiceName,
            "Ping",
            __Marshaller_hub_PingRequest,
            __Marshaller_hub_PingResponse);

        /// <summary>
        /// Unary lookup of a connection string. The request type carries the id the server looks
        /// up.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse> __Method_GetConnectionString = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse>(
            grpc::MethodType.Unary,
            __ServiceName,
            "GetConnectionString",
            __Marshaller_hub_ConnectionStringRequest,
            __Marshaller_hub_ConnectionStringResponse);

        /// <summary>
        /// This method and the next take different request types but reply with the same
        /// SendEmailResponse.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> __Method_SendEmail = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse>(
            grpc::MethodType.Unary,
            __ServiceName,
            "SendEmail",
            __Marshaller_hub_SendEmailReuest,
            __Marshaller_hub_SendEmailResponse);

        /// <summary>
        /// Still unary. All attachments travel inside the one request message rather than as a
        /// stream.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> __Method_SendEmailWithAttachments = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse>(
            grpc::MethodType.Unary,
            __ServiceName,
            "SendEmailWithAttachments",
            __Marshaller_hub_SendEmailWithAttachmentsReuest,
            __Marshaller_hub_SendEmailResponse);

        /// <summary>
        /// ClientStreaming: the client sends any number of LogUploadRequest items and gets back one
        /// LogUploadResponse. The method type must be the same on both sides.
        /// </summary>
        static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse> __Method_UploadLog = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse>(
            grpc::MethodType.ClientStreaming,
            __ServiceName,
            "UploadLog",
            __Marshaller_hub_LogUploadRequest,
            __Marshaller_hub_LogUploadResponse);

        /// <summary>Service descriptor</summary>
        public static global::Google.Protobuf.Reflection.ServiceDescriptor Descriptor
        {
            // Index 0 is the first service declared in the proto file. This points at Hub only
            // while Hub stays first there.
            get { return global::QuataRo.Tariscope.WebAdministration.Server.Hub.HubReflection.Descriptor.Services[0]; }
        }

        /// <summary>Base class for server-side implementations of Hub</summary>
        [grpc::BindServiceMethod(typeof(Hub), "BindService")]
        public abstract class HubBase
        {
            /// <summary>
            /// Used by a service to register itself in the hub
            /// </summary>
            /// <param name="request">The request received from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse> Register(global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest request, grpc::ServerCallContext context)
            {
                // Every method defaults to this throw. A method that is not overridden answers
                // with StatusCode.Unimplemented and an empty detail, and the server keeps running.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

            /// <summary>
            /// Used by a service to unregister itself from the hub
            /// </summary>
            /// <param name="request">The request received from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::Google.Protobuf.WellKnownTypes.Empty> Unregister(global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest request, grpc::ServerCallContext context)
            {
                // Default reply for Unregister until a subclass overrides it.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

            /// <summary>
            /// Used by a service to receive a ping
            /// </summary>
            /// <param name="request">The request received from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse> Ping(global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest request, grpc::ServerCallContext context)
            {
                // Default reply for Ping. Clients that ping an implementation without this
                // override see Unimplemented on every ping.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

            /// <summary>
            /// Retrieves a connection string associated with given id
            /// </summary>
            /// <param name="request">The request received from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse> GetConnectionString(global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest request, grpc::ServerCallContext context)
            {
                // Default reply for GetConnectionString until it is overridden.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

            /// <summary>
            /// sends an email
            /// </summary>
            /// <param name="request">The request received from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> SendEmail(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest request, grpc::ServerCallContext context)
            {
                // Default reply for SendEmail until it is overridden.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

            /// <summary>
            /// Sends an email with attachments
            /// </summary>
            /// <param name="request">The request received from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> SendEmailWithAttachments(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest request, grpc::ServerCallContext context)
            {
                // Default reply for SendEmailWithAttachments. It is separate from SendEmail and
                // must be overridden on its own.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

            /// <summary>
            /// Uploads a log to the hub
            /// </summary>
            /// <param name="requestStream">Used for reading requests from the client.</param>
            /// <param name="context">The context of the server-side call handler being invoked.</param>
            /// <returns>The response to send back to the client (wrapped by a task).</returns>
            public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse> UploadLog(grpc::IAsyncStreamReader<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest> requestStream, grpc::ServerCallContext context)
            {
                // Without an override the stream is rejected with Unimplemented, and the client
                // sees this through its response task.
                throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
            }

        }

        /// <summary>Client for Hub</summary>
        public class HubClient : grpc::ClientBase<HubClient>
        {
            /// <summary>Creates a new client for Hub</summary>
            /// <param name="channel">The channel to use to make remote calls.</param>
            public HubClient(grpc::ChannelBase channel) : base(channel)
            {
            }
            /// <summary>Creates a new client for Hub that uses a custom <c>CallInvoker</c>.</summary>
            /// <param name="callInvoker">The callInvoker to use to make remote calls.</param>
            public HubClient(grpc::CallInvoker callInvoker) : base(callInvoker)
            {
            }
            /// <summary>Protected parameterless constructor to allow creation of test doubles.</summary>
            protected HubClient() : base()
            {
            }
            /// <summary>Protected constructor to allow creation of configured clients.</summary>
            /// <param name="configuration">The client configuration.</param>
            protected HubClient(ClientBaseConfiguration configuration) : base(configuration)
            {
            }

            /// <summary>
            /// Used by a service to register itself in the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse Register(global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Folds the loose arguments into CallOptions. The deadline is an absolute
                // DateTime, not a duration, and null means no deadline at all.
                return Register(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Used by a service to register itself in the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse Register(global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest request, grpc::CallOptions options)
            {
                // Blocks the calling thread until the reply arrives. A non-OK status is thrown as
                // RpcException. A null host sends the call to the channel's own target.
                return CallInvoker.BlockingUnaryCall(__Method_Register, null, options, request);
            }
            /// <summary>
            /// Used by a service to register itself in the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse> RegisterAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Same arguments as the blocking overload, but returns at once. Await the call to
                // get the reply or the RpcException.
                return RegisterAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Used by a service to register itself in the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse> RegisterAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest request, grpc::CallOptions options)
            {
                // Disposing the returned call before it completes cancels it on the server side as
                // well.
                return CallInvoker.AsyncUnaryCall(__Method_Register, null, options, request);
            }
            /// <summary>
            /// Used by a service to unregister itself from the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::Google.Protobuf.WellKnownTypes.Empty Unregister(global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Wraps the optional arguments and delegates to the CallOptions overload.
                return Unregister(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Used by a service to unregister itself from the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::Google.Protobuf.WellKnownTypes.Empty Unregister(global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest request, grpc::CallOptions options)
            {
                // The reply is Empty, so success means only that no RpcException was thrown.
                return CallInvoker.BlockingUnaryCall(__Method_Unregister, null, options, request);
            }
            /// <summary>
            /// Used by a service to unregister itself from the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::Google.Protobuf.WellKnownTypes.Empty> UnregisterAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Non-blocking form of Unregister. Its result holds no data, only completion or
                // failure.
                return UnregisterAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Used by a service to unregister itself from the hub
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::Google.Protobuf.WellKnownTypes.Empty> UnregisterAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest request, grpc::CallOptions options)
            {
                // Awaiting the call object surfaces the final status as an exception when it is
                // not OK.
                return CallInvoker.AsyncUnaryCall(__Method_Unregister, null, options, request);
            }
            /// <summary>
            /// Used by a service to receive a ping
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse Ping(global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Each ping is its own call. Without a deadline it waits until the channel fails
                // or the token is cancelled.
                return Ping(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Used by a service to receive a ping
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse Ping(global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest request, grpc::CallOptions options)
            {
                // Blocking ping. An unreachable hub shows up as an RpcException, not as a field in
                // PingResponse.
                return CallInvoker.BlockingUnaryCall(__Method_Ping, null, options, request);
            }
            /// <summary>
            /// Used by a service to receive a ping
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse> PingAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Non-blocking ping that keeps the caller's thread free while it waits for the
                // hub.
                return PingAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Used by a service to receive a ping
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse> PingAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest request, grpc::CallOptions options)
            {
                // The returned call should be awaited or disposed so its resources are released.
                return CallInvoker.AsyncUnaryCall(__Method_Ping, null, options, request);
            }
            /// <summary>
            /// Retrieves a connection string associated with given id
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse GetConnectionString(global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Wraps the optional arguments for the id lookup.
                return GetConnectionString(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Retrieves a connection string associated with given id
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse GetConnectionString(global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest request, grpc::CallOptions options)
            {
                // Blocking lookup by id. A transport failure or non-OK status is thrown as
                // RpcException.
                return CallInvoker.BlockingUnaryCall(__Method_GetConnectionString, null, options, request);
            }
            /// <summary>
            /// Retrieves a connection string associated with given id
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse> GetConnectionStringAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Non-blocking form of the connection-string lookup.
                return GetConnectionStringAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Retrieves a connection string associated with given id
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse> GetConnectionStringAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest request, grpc::CallOptions options)
            {
                // The call object exposes response headers and status besides the reply itself.
                return CallInvoker.AsyncUnaryCall(__Method_GetConnectionString, null, options, request);
            }
            /// <summary>
            /// sends an email
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse SendEmail(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Wraps the optional arguments for a plain email without attachments.
                return SendEmail(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// sends an email
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse SendEmail(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest request, grpc::CallOptions options)
            {
                // Blocking send. The whole email is serialized before anything goes out.
                return CallInvoker.BlockingUnaryCall(__Method_SendEmail, null, options, request);
            }
            /// <summary>
            /// sends an email
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> SendEmailAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Non-blocking form of SendEmail. It shares its reply type with the attachments
                // variant.
                return SendEmailAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// sends an email
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> SendEmailAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest request, grpc::CallOptions options)
            {
                // Await the returned call to get the SendEmailResponse or the failure status.
                return CallInvoker.AsyncUnaryCall(__Method_SendEmail, null, options, request);
            }
            /// <summary>
            /// Sends an email with attachments
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse SendEmailWithAttachments(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Attachments are carried inside one request message, so the whole email must fit
                // within the channel's message size limit.
                return SendEmailWithAttachments(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Sends an email with attachments
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The response received from the server.</returns>
            public virtual global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse SendEmailWithAttachments(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest request, grpc::CallOptions options)
            {
                // Blocking send. A large attachment set is serialized in full, in memory, before
                // the call starts.
                return CallInvoker.BlockingUnaryCall(__Method_SendEmailWithAttachments, null, options, request);
            }
            /// <summary>
            /// Sends an email with attachments
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> SendEmailWithAttachmentsAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Non-blocking form. The request is still one message, so size limits apply just
                // as for the blocking call.
                return SendEmailWithAttachmentsAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Sends an email with attachments
            /// </summary>
            /// <param name="request">The request to send to the server.</param>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse> SendEmailWithAttachmentsAsync(global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest request, grpc::CallOptions options)
            {
                // The returned call holds the single SendEmailResponse once the server has handled
                // the whole message.
                return CallInvoker.AsyncUnaryCall(__Method_SendEmailWithAttachments, null, options, request);
            }
            /// <summary>
            /// Uploads a log to the hub
            /// </summary>
            /// <param name="headers">The initial metadata to send with the call. This parameter is optional.</param>
            /// <param name="deadline">An optional deadline for the call. The call will be cancelled if deadline is hit.</param>
            /// <param name="cancellationToken">An optional token for canceling the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncClientStreamingCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse> UploadLog(grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
            {
                // Takes no request. The caller writes items to RequestStream, then calls
                // CompleteAsync, and only then awaits ResponseAsync for the single reply.
                return UploadLog(new grpc::CallOptions(headers, deadline, cancellationToken));
            }
            /// <summary>
            /// Uploads a log to the hub
            /// </summary>
            /// <param name="options">The options for the call.</param>
            /// <returns>The call object.</returns>
            public virtual grpc::AsyncClientStreamingCall<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse> UploadLog(grpc::CallOptions options)
            {
                // The stream opens at once. A call that is never completed or disposed keeps it
                // open on both ends.
                return CallInvoker.AsyncClientStreamingCall(__Method_UploadLog, null, options);
            }
            /// <summary>
            /// ClientBase calls this when it needs a copy with new configuration, for example from
            /// WithHost.
            /// </summary>
            protected override HubClient NewInstance(ClientBaseConfiguration configuration)
            {
                return new HubClient(configuration);
            }
        }

        /// <summary>Creates service definition that can be registered with a server</summary>
        /// <param name="serviceImpl">An object implementing the server-side handling logic.</param>
        public static grpc::ServerServiceDefinition BindService(HubBase serviceImpl)
        {
            // Binds all seven methods to serviceImpl. It needs a non-null instance, since each
            // handler is taken from that object.
            return grpc::ServerServiceDefinition.CreateBuilder()
                .AddMethod(__Method_Register, serviceImpl.Register)
                .AddMethod(__Method_Unregister, serviceImpl.Unregister)
                .AddMethod(__Method_Ping, serviceImpl.Ping)
                .AddMethod(__Method_GetConnectionString, serviceImpl.GetConnectionString)
                .AddMethod(__Method_SendEmail, serviceImpl.SendEmail)
                .AddMethod(__Method_SendEmailWithAttachments, serviceImpl.SendEmailWithAttachments)
                .AddMethod(__Method_UploadLog, serviceImpl.UploadLog).Build();
        }

        /// <summary>Register service method with a service binder with or without implementation.</summary>
        /// <param name="serviceBinder">Service methods will be bound by calling <c>AddMethod</c> on this object.</param>
        /// <param name="serviceImpl">An object implementing the server-side handling logic.</param>
        public static void BindService(grpc::ServiceBinderBase serviceBinder, HubBase serviceImpl)
        {
            // serviceImpl may be null here. The methods are then added without handlers, which
            // lets a binder learn the method list alone. Keep this list in step with the builder
            // above.
            serviceBinder.AddMethod(__Method_Register, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterResponse>(serviceImpl.Register));
            serviceBinder.AddMethod(__Method_Unregister, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.UnregisterRequest, global::Google.Protobuf.WellKnownTypes.Empty>(serviceImpl.Unregister));
            serviceBinder.AddMethod(__Method_Ping, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.PingResponse>(serviceImpl.Ping));
            serviceBinder.AddMethod(__Method_GetConnectionString, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.ConnectionStringResponse>(serviceImpl.GetConnectionString));
            serviceBinder.AddMethod(__Method_SendEmail, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailReuest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse>(serviceImpl.SendEmail));
            serviceBinder.AddMethod(__Method_SendEmailWithAttachments, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailWithAttachmentsReuest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.SendEmailResponse>(serviceImpl.SendEmailWithAttachments));
            // UploadLog needs the client-streaming delegate type to match its method type. A unary
            // delegate would not fit.
            serviceBinder.AddMethod(__Method_UploadLog, serviceImpl == null ? null : new grpc::ClientStreamingServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadRequest, global::QuataRo.Tariscope.WebAdministration.Server.Hub.LogUploadResponse>(serviceImpl.UploadLog));
        }

    }
}
#endregion
