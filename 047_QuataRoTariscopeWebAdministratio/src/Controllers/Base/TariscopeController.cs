/*
 * Base MVC controller that replaces the action result with a plain-text notice when the User-Agent
 * contains MSIE or Trident.
 */
using System.Linq;

using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;

using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Base
{
    public class TariscopeController : Controller
    {
        /// <summary>
        ///     <para>
        ///        The action executing.
        ///     </para>
        /// </summary>
        /// <param name="context">
        ///     <para>
        ///         The context.
        ///     </para>
        /// </param>
        public override void OnActionExecuting(ActionExecutingContext context)
        {
            if (context.HttpContext.Request.Headers.ContainsKey("User-Agent"))
            {
                string agentName = context.HttpContext.Request.Headers["User-Agent"].FirstOrDefault();
                // The check is a case-sensitive substring match on the first User-Agent value.
                if (agentName.Contains("MSIE") || agentName.Contains("Trident"))                    
                {
                    // Setting context.Result stops the action from running, and the notice goes
                    // out as a 200 text response, not an error status.
                    context.Result = this.Content("Internet Explorer is not supported, please use modern browsers.");
                }
            }

            base.OnActionExecuting(context);
        }
    }
}
