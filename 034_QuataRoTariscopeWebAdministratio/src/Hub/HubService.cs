/*
 * Serves the gRPC hub that remote service instances call to register, unregister, ping, fetch the
 * database connection string, upload log files and send email. Most calls check the license first
 * and return an InvalidLicense error instead of failing; Unregister and UploadLog skip that check.
 * Registration and ping state, email sending and attachment temp files are all handled by the
 * shared MainServer, so the hub keeps no state beyond its two injected services. An instance has
 * to register before it pings, because MainServer answers pings from unknown instances with
 * NotRegistered.
 */
using Grpc.Core;

using Microsoft.AspNetCore.Authorization;

using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Settings;

using System;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Server.Hub
{
    public class HubService : Hub.HubBase
    {
        private readonly MainServer mainServer;
        private readonly LicenseService licenseService;

		public HubService(MainServer mainServer, LicenseService licenseService)
        {
            this.mainServer = mainServer;
            this.licenseService = licenseService;
        }

        #region Services
        /// <summary>
        /// Registration records the instance and also returns the connection string, so a newly
        /// started service gets its database settings in the same round trip. The server type here
        /// is fixed to MSSQL.
        /// </summary>
        public async override Task<RegisterResponse> Register(RegisterRequest request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
                return new RegisterResponse() { Error = ErrorType.InvalidLicense };

            mainServer.RegisterService(request);
            
            return new RegisterResponse()
            {
                Success = new Success()
                {
                    ServerType = SqlServerType.Mssql,
                    ConnectionString = TariscopeSettings.Connection.ConnectionString                     
                }
            };
        }

        /// <summary>
        /// No license check here, so an instance can still remove itself after the license stops
        /// being valid.
        /// </summary>
        public override Task<Google.Protobuf.WellKnownTypes.Empty> Unregister(UnregisterRequest request, ServerCallContext context)
        {
            mainServer.UnregisterService(request);
            
            return Task.FromResult(new Google.Protobuf.WellKnownTypes.Empty());
        }

        public override async Task<PingResponse> Ping(PingRequest request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
                return new PingResponse() { Error = ErrorType.InvalidLicense };

            // MainServer answers NotRegistered for an instance it has no entry for, and that
            // response is passed back unchanged.
            return mainServer.PingService(request);
        }

        /// <summary>
        /// Returns the same payload as a successful Register but leaves the registration state
        /// untouched.
        /// </summary>
        public async override Task<ConnectionStringResponse> GetConnectionString(ConnectionStringRequest request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
                return new ConnectionStringResponse() { Error = ErrorType.InvalidLicense };

            return new ConnectionStringResponse()
            {
                Success = new Success()
                {
                    ServerType = SqlServerType.Mssql,
                    ConnectionString = TariscopeSettings.Connection.ConnectionString
                }
            };
        }
        #endregion

        public override async Task<LogUploadResponse> UploadLog(IAsyncStreamReader<LogUploadRequest> requestStream, ServerCallContext context)
        {
            // GetTempFileName creates an empty file. Chunks are buffered there so that the
            // destination is replaced only after the whole stream has arrived.
            string tempFile = System.IO.Path.GetTempFileName();
            string fileName = string.Empty;

            try
            {
                using (Stream stream = File.OpenWrite(tempFile))
                {
                    await foreach (var item in requestStream.ReadAllAsync())
                    {
                        // Every chunk carries a name and the last one read is kept. A stream with
                        // no chunks leaves the name empty, which gives Success = false below.
                        fileName = item.FileName;
                        stream.Write(item.Content.ToByteArray());
                    }
                }

                if (!string.IsNullOrWhiteSpace(fileName))
                {
                    // The client names the file by its own remote log path; only the name is kept,
                    // in this server's remote log folder, where the log pages read it.
                    fileName = Path.Combine(TariscopeSettings.Logs.ObserversRemoteLogPath, Path.GetFileName(fileName));

                    // File.Move does not overwrite an existing target, so an earlier upload of the
                    // same log is deleted first.
                    if (File.Exists(fileName))
                        File.Delete(fileName);

                    File.Move(tempFile, fileName);

                    return new LogUploadResponse() { Success = true };
                }
                else
                {
                    return new LogUploadResponse() { Success = false };
                }
            }
            catch(Exception ex)
            {
                throw;
            }
            finally
            {
                // This runs on every path. After a successful move the temp path no longer exists;
                // otherwise it removes the partial or unnamed upload. Errors are swallowed so that
                // cleanup cannot replace the result or the exception being rethrown.
                try { File.Delete(tempFile); } catch { }
            }
        }

        public async override Task<SendEmailResponse> SendEmail(SendEmailReuest request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
                return new SendEmailResponse() { Error = ErrorType.InvalidLicense };

            if (string.IsNullOrWhiteSpace(request.Subject))
                return new SendEmailResponse() { Error = ErrorType.EmptyEmailSubject };

            if (string.IsNullOrWhiteSpace(request.Body))
                return new SendEmailResponse() { Error = ErrorType.EmptyEmailBody };

            // Address and the configured default address may be combined; SendEmailAsync shows
            // how.
            var result = await mainServer.SendEmailAsync(request.Address, request.IncludeDefault, request.Subject, request.Body);

            return new SendEmailResponse()
            {
                Success = result.IsSuccess
            };
        }

        public async override Task<SendEmailResponse> SendEmailWithAttachments(SendEmailWithAttachmentsReuest request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
                return new SendEmailResponse() { Error = ErrorType.InvalidLicense };

            if (string.IsNullOrWhiteSpace(request.Subject))
                return new SendEmailResponse() { Error = ErrorType.EmptyEmailSubject };

            if (string.IsNullOrWhiteSpace(request.Body))
                return new SendEmailResponse() { Error = ErrorType.EmptyEmailBody };

            // Unlike SendEmail, this call passes false for the default address, so Address itself
            // must name a recipient or SendEmailAsync returns an empty-destination failure.
            if (request.Attachments.Count == 0)
                return new SendEmailResponse() { Error = ErrorType.EmptyEmailAttachment };

            var attachments = mainServer.CreateAttachmentFiles(request.Attachments);

            var result = await mainServer.SendEmailAsync(request.Address, false, request.Subject, request.Body, attachments);
            // The temp files created above are deleted once the awaited send returns. Only the
            // success flag is passed back to the caller.
            mainServer.ReleaseAttachmentFiles(attachments);
            
            return new SendEmailResponse()
            {
                Success = result.IsSuccess
            };
        }
    }
}
