/*
 * Appends one access log line per request after the rest of the pipeline has run, so the final
 * status code is recorded. Lines go to a file in the Kestrel log folder whose name depends on the
 * configured period. A static lock keeps concurrent requests from writing to the file at the same
 * time.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Middlewares
{
    public class KestrelLoggerMiddleware
    {
        private readonly RequestDelegate _next;
        protected static readonly object lockObj = new Object();

        public KestrelLoggerMiddleware(RequestDelegate next)
        {
            _next = next;
        }

        public async Task Invoke(HttpContext context)
        {
            // The request text is captured before next, so the logged path is the one received
            // even if a later middleware rewrites Request.Path.
            string requestBodyText = FormatRequest(context.Request);

            await _next.Invoke(context);

            lock (lockObj)
            {
                using (StreamWriter file = new StreamWriter(GetFilePath(), true))
                {
                    file.WriteLine(string.Format("{0} [{1}] {2} {3}", context.Connection.RemoteIpAddress, DateTime.Now, requestBodyText, context.Response.StatusCode));
                    file.Close();
                }
            }
        }

        /// <summary>
        /// For example, scheme https, method GET, path /Account/Login and query ?x=1 give: https
        /// "GET /Account/Login?x=1".
        /// </summary>
        private string FormatRequest(HttpRequest request)
        {
            return string.Format("{0} \"{1} {2}{3}\"", request.Scheme, request.Method, request.Path, request.QueryString);
        }

        private string GetFilePath()
        {
            string path = Path.Combine(TariscopeSettings.Logs.KestrelLogPath);

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            // An unknown period falls to the daily name. The weekly name uses the current year and
            // month with the day numbers of the week's Monday and Sunday.
            switch (TariscopeSettings.Server.KestrelLoggerPeriod)
            {
                case KestrelLogPeriod.Everyday:
                default:
                    {
                        path = Path.Combine(path, string.Format("Daily[Y{0}M{1}D{2}].log", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day));
                        break;
                    }
                case KestrelLogPeriod.Everyweek:
                    {
                        var start = StartOfWeek(DateTime.Now, DayOfWeek.Monday);
                        var end = start.AddDays(6);
                        path = Path.Combine(path, string.Format("Weekly[Y{0}M{1}D{2}-{3}].log", DateTime.Now.Year, DateTime.Now.Month, start.Date.Day, end.Date.Day));
                        break;
                    }
                case KestrelLogPeriod.Everymonth:
                    {
                        path = Path.Combine(path, string.Format("Montly[Y{0}M{1}].log", DateTime.Now.Year, DateTime.Now.Month));
                        break;
                    }
            }

            return path;
        }

        private DateTime StartOfWeek(DateTime dt, DayOfWeek startOfWeek)
        {
            // Counts the days back to the start of the week. Starting from Monday, a Wednesday
            // gives (7 + 2) % 7 = 2 and a Sunday gives (7 - 1) % 7 = 6.
            int diff = (7 + (dt.DayOfWeek - startOfWeek)) % 7;
            return dt.AddDays(-1 * diff).Date;
        }
    }
}
