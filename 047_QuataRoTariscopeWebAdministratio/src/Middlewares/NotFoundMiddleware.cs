/*
 * Turns a 404 that nothing has written yet into an error page by rewriting the request path and
 * running the rest of the pipeline a second time. The original path is kept in
 * Items["originalPath"]. Abonents get the personal area 404, paths under /api/ get /api/notfound,
 * and all others get /Error/404.
 */
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using QuataRo.Tariscope.WebAdministration.Helpers;

namespace QuataRo.Tariscope.WebAdministration.Middlewares
{
    public class NotFoundMiddleware
    {
        private readonly RequestDelegate next;

        public NotFoundMiddleware(RequestDelegate next)
        {
            this.next = next;
        }

        public async Task Invoke(HttpContext context)
        {
            await next(context);

            if (context.Response.StatusCode == 404 && !context.Response.HasStarted)
            {
                context.Items["originalPath"] = context.Request.Path.Value;

                if (context.Request.Cookies.IsAbonent())
                {
                    context.Request.Path = "/PersonalArea/Error/404";
                }
                else
                {
                    context.Request.Path = context.Request.Path.Value.StartsWith("/api/") ? "/api/notfound" : "/Error/404";
                }

                await next(context);
            }
        }
    }
}
