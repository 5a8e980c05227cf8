/*
 * Catches any exception thrown further down the pipeline, logs it to the main log and redirects
 * the browser to an error page, using the personal area pages for abonents. SQL Server errors of
 * severity 20 or higher, the fatal level that ends the connection, get the data server page; every
 * other exception gets the 500 page. A cancelled request is ignored without logging.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.Data.SqlClient;
using QuataRo.Shared;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Middlewares
{
    public class GlobalExceptionMiddleware
    {
        private readonly RequestDelegate next;

        public GlobalExceptionMiddleware(RequestDelegate next)
        {
            this.next = next;
        }

        public async Task InvokeAsync(HttpContext httpContext)
        {
            // IsAbonent only checks that the session cookie exists; its value is not read.
            bool IsAbonent = httpContext.Request.Cookies.IsAbonent();
            try
            {
                await next(httpContext);
            }
            catch (OperationCanceledException) { }
            catch (Exception ex)
            {
                if (ex is SqlException && (ex as SqlException).Class >= 20)
                {
                    // Logger.Configure runs before writing, so the entry goes to the main log file
                    // at the FULL level.
                    Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.MainLogFile, LogLevels.FULL);
                    Logger.Status(new string('=', 25));
                    Logger.Status(Resource.SQLServerConnectionError);
                    Logger.Exception(ex);
                    Logger.Status(new string('=', 50));

                    httpContext.Response.StatusCode = 503;
                    // The redirect replaces the 503 with a redirect status, and the exception is
                    // swallowed here, as in the general case below.
                    httpContext.Response.Redirect(IsAbonent ? "/PersonalArea/Error" : "/Error/DataServer");
                    return;
                }

                Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.MainLogFile, LogLevels.FULL);
                Logger.Status(new string('=', 25));
                Logger.Status(Resource.SomethingWentWrong);
                Logger.Exception(ex);
                Logger.Status(new string('=', 50));

                httpContext.Response.StatusCode = 500;
                httpContext.Response.Redirect(IsAbonent ? "/PersonalArea/Error/500" : "/Error/500");
                // The exception is swallowed once logged, so the redirect reaches the client.
                return;
            }
        }
    }
}
