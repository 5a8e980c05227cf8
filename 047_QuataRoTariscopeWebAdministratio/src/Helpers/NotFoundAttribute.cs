/*
 * Lets an action answer 404 when a named boolean switch on PASettings.Instance is off.
 */
using System;
using System.Threading.Tasks;

using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;

using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    [AttributeUsage(AttributeTargets.Method)]
    public class NotFoundAttribute : Attribute, IAsyncAuthorizationFilter
    {
        public string ParametrName { get; private set; }

        public NotFoundAttribute(string ParametrName)
        {
            this.ParametrName = ParametrName;
        }

        /// <summary>
        /// Reads the property named ParametrName by reflection on every request. It must exist on
        /// PASettings and be a bool for the cast to succeed. Setting Result in an authorization
        /// filter ends the pipeline, so the action never runs.
        /// </summary>
        public Task OnAuthorizationAsync(AuthorizationFilterContext context)
        {
            if (!((bool)PASettings.Instance.GetType().GetProperty(this.ParametrName).GetValue(PASettings.Instance)))
            {
                context.Result = new NotFoundResult();
            }
            return Task.CompletedTask;
        }
    }
}
