#pragma warning disable 0414, 1591
#region Designer generated code

using grpc = global::Grpc.Core;

namespace QuataRo.Tariscope.WebAdministration.Server.Observers {
  public static partial class Observers
  {
    static readonly string __ServiceName = "observers.Observers";

    static void __Helper_SerializeMessage(global::Google.Protobuf.IMessage message, grpc::SerializationContext context)
    {
      #if !GRPC_DISABLE_PROTOBUF_BUFFER_SERIALIZATION
      if (message is global::Google.Protobuf.IBufferMessage)
      {
        context.SetPayloadLength(message.CalculateSize());
        global::Google.Protobuf.MessageExtensions.WriteTo(message, context.GetBufferWriter());
        context.Complete();
        return;
      }
      #endif
      context.Complete(global::Google.Protobuf.MessageExtensions.ToByteArray(message));
    }

    static class __Helper_MessageCache<T>
    {
      public static readonly bool IsBufferMessage = global::System.Reflection.IntrospectionExtensions.GetTypeInfo(typeof(global::Google.Protobuf.IBufferMessage)).IsAssignableFrom(typeof(T));
    }

    static T __Helper_DeserializeMessage<T>(grpc::DeserializationContext context, global::Google.Protobuf.MessageParser<T> parser) where T : global::Google.Protobuf.IMessage<T>
    {
      #if !GRPC_DISABLE_PROTOBUF_BUFFER_SERIALIZATION
      if (__Helper_MessageCache<T>.IsBufferMessage)
      {
        return parser.ParseFrom(context.PayloadAsReadOnlySequence());
      }
      #endif
      return parser.ParseFrom(context.PayloadAsNewBuffer());
    }

    static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report> __Marshaller_observers_Report = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report.Parser));
    static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Marshaller_observers_ReportResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse.Parser));
    static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport> __Marshaller_observers_CallReport = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport.Parser));
    static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest> __Marshaller_observers_ConfigurationRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest.Parser));
    static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> __Marshaller_observers_ConfigurationResponse = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse.Parser));
    static readonly grpc::Marshaller<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest> __Marshaller_observers_ConfigurationSetRequest = grpc::Marshallers.Create(__Helper_SerializeMessage, context => __Helper_DeserializeMessage(context, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest.Parser));

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_Start = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "Start",
        __Marshaller_observers_Report,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_DatabaseConnect = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "DatabaseConnect",
        __Marshaller_observers_Report,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_DatabaseDisconnect = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "DatabaseDisconnect",
        __Marshaller_observers_Report,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_DatasourceConnect = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "DatasourceConnect",
        __Marshaller_observers_Report,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_DatasourceDisconnect = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "DatasourceDisconnect",
        __Marshaller_observers_Report,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_CdrReceived = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "CdrReceived",
        __Marshaller_observers_Report,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> __Method_CallReceived = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "CallReceived",
        __Marshaller_observers_CallReport,
        __Marshaller_observers_ReportResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> __Method_GetConfiguration = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "GetConfiguration",
        __Marshaller_observers_ConfigurationRequest,
        __Marshaller_observers_ConfigurationResponse);

    static readonly grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> __Method_SetConfiguration = new grpc::Method<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse>(
        grpc::MethodType.Unary,
        __ServiceName,
        "SetConfiguration",
        __Marshaller_observers_ConfigurationSetRequest,
        __Marshaller_observers_ConfigurationResponse);

    /// <summary>Service descriptor</summary>
    public static global::Google.Protobuf.Reflection.ServiceDescriptor Descriptor
    {
      get { return global::QuataRo.Tariscope.WebAdministration.Server.Observers.ObserversReflection.Descriptor.Services[0]; }
    }

    /// <summary>Base class for server-side implementations of Observers</summary>
    [grpc::BindServiceMethod(typeof(Observers), "BindService")]
    public abstract partial class ObserversBase
    {
      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> Start(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatabaseConnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatabaseDisconnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatasourceConnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatasourceDisconnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> CdrReceived(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> CallReceived(global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> GetConfiguration(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

      public virtual global::System.Threading.Tasks.Task<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> SetConfiguration(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest request, grpc::ServerCallContext context)
      {
        throw new grpc::RpcException(new grpc::Status(grpc::StatusCode.Unimplemented, ""));
      }

    }

    /// <summary>Client for Observers</summary>
    public partial class ObserversClient : grpc::ClientBase<ObserversClient>
    {
      /// <summary>Creates a new client for Observers</summary>
      /// <param name="channel">The channel to use to make remote calls.</param>
      public ObserversClient(grpc::ChannelBase channel) : base(channel)
      {
      }
      /// <summary>Creates a new client for Observers that uses a custom <c>CallInvoker</c>.</summary>
      /// <param name="callInvoker">The callInvoker to use to make remote calls.</param>
      public ObserversClient(grpc::CallInvoker callInvoker) : base(callInvoker)
      {
      }
      /// <summary>Protected parameterless constructor to allow creation of test doubles.</summary>
      protected ObserversClient() : base()
      {
      }
      /// <summary>Protected constructor to allow creation of configured clients.</summary>
      /// <param name="configuration">The client configuration.</param>
      protected ObserversClient(ClientBaseConfiguration configuration) : base(configuration)
      {
      }

      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse Start(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return Start(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse Start(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_Start, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> StartAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return StartAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> StartAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_Start, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatabaseConnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatabaseConnect(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatabaseConnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_DatabaseConnect, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatabaseConnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatabaseConnectAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatabaseConnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_DatabaseConnect, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatabaseDisconnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatabaseDisconnect(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatabaseDisconnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_DatabaseDisconnect, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatabaseDisconnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatabaseDisconnectAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatabaseDisconnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_DatabaseDisconnect, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatasourceConnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatasourceConnect(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatasourceConnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_DatasourceConnect, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatasourceConnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatasourceConnectAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatasourceConnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_DatasourceConnect, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatasourceDisconnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatasourceDisconnect(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse DatasourceDisconnect(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_DatasourceDisconnect, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatasourceDisconnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return DatasourceDisconnectAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> DatasourceDisconnectAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_DatasourceDisconnect, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse CdrReceived(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return CdrReceived(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse CdrReceived(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_CdrReceived, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> CdrReceivedAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return CdrReceivedAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> CdrReceivedAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_CdrReceived, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse CallReceived(global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return CallReceived(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse CallReceived(global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_CallReceived, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> CallReceivedAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return CallReceivedAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse> CallReceivedAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_CallReceived, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse GetConfiguration(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return GetConfiguration(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse GetConfiguration(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_GetConfiguration, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> GetConfigurationAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return GetConfigurationAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> GetConfigurationAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_GetConfiguration, null, options, request);
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse SetConfiguration(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return SetConfiguration(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse SetConfiguration(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest request, grpc::CallOptions options)
      {
        return CallInvoker.BlockingUnaryCall(__Method_SetConfiguration, null, options, request);
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> SetConfigurationAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest request, grpc::Metadata headers = null, global::System.DateTime? deadline = null, global::System.Threading.CancellationToken cancellationToken = default(global::System.Threading.CancellationToken))
      {
        return SetConfigurationAsync(request, new grpc::CallOptions(headers, deadline, cancellationToken));
      }
      public virtual grpc::AsyncUnaryCall<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse> SetConfigurationAsync(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest request, grpc::CallOptions options)
      {
        return CallInvoker.AsyncUnaryCall(__Method_SetConfiguration, null, options, request);
      }
      /// <summary>Creates a new instance of client from given <c>ClientBaseConfiguration</c>.</summary>
      protected override ObserversClient NewInstance(ClientBaseConfiguration configuration)
      {
        return new ObserversClient(configuration);
      }
    }

      /// <summary>Creates service definition that can be registered with a server</summary>
      /// <param name="serviceImpl">An object implementing the server-side handling logic.</param>
      public static grpc::ServerServiceDefinition BindService(ObserversBase serviceImpl)
      {
        return grpc::ServerServiceDefinition.CreateBuilder()
            .AddMethod(__Method_Start, serviceImpl.Start)
            .AddMethod(__Method_DatabaseConnect, serviceImpl.DatabaseConnect)
            .AddMethod(__Method_DatabaseDisconnect, serviceImpl.DatabaseDisconnect)
            .AddMethod(__Method_DatasourceConnect, serviceImpl.DatasourceConnect)
            .AddMethod(__Method_DatasourceDisconnect, serviceImpl.DatasourceDisconnect)
            .AddMethod(__Method_CdrReceived, serviceImpl.CdrReceived)
            .AddMethod(__Method_CallReceived, serviceImpl.CallReceived)
            .AddMethod(__Method_GetConfiguration, serviceImpl.GetConfiguration)
            .AddMethod(__Method_SetConfiguration, serviceImpl.SetConfiguration).Build();
      }

      /// <summary>Register service method implementations with a service binder. Useful when customizing the service binding logic.
      /// Note: this method is part of an experimental API that can change or be removed without any prior notice.</summary>
      /// <param name="serviceBinder">Service methods will be bound by calling <c>AddMethod</c> on this object.</param>
      /// <param name="serviceImpl">An object implementing the server-side handling logic.</param>
      public static void BindService(grpc::ServiceBinderBase serviceBinder, ObserversBase serviceImpl)
      {
        serviceBinder.AddMethod(__Method_Start, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.Start));
        serviceBinder.AddMethod(__Method_DatabaseConnect, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.DatabaseConnect));
        serviceBinder.AddMethod(__Method_DatabaseDisconnect, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.DatabaseDisconnect));
        serviceBinder.AddMethod(__Method_DatasourceConnect, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.DatasourceConnect));
        serviceBinder.AddMethod(__Method_DatasourceDisconnect, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.DatasourceDisconnect));
        serviceBinder.AddMethod(__Method_CdrReceived, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.CdrReceived));
        serviceBinder.AddMethod(__Method_CallReceived, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse>(serviceImpl.CallReceived));
        serviceBinder.AddMethod(__Method_GetConfiguration, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse>(serviceImpl.GetConfiguration));
        serviceBinder.AddMethod(__Method_SetConfiguration, serviceImpl == null ? null : new grpc::UnaryServerMethod<global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest, global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse>(serviceImpl.SetConfiguration));
      }

  }
}
#endregion
