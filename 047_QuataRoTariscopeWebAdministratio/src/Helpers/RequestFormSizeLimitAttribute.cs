/*
 * Overrides the form value count limit for one controller or action.
 */
using System;

using Microsoft.AspNetCore.Http.Features;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method, AllowMultiple = false, Inherited = true)]
    public class RequestFormSizeLimitAttribute : Attribute, IAuthorizationFilter, IOrderedFilter
    {
        private readonly FormOptions _formOptions;
        public RequestFormSizeLimitAttribute(int valueCountLimit)
        {
            _formOptions = new FormOptions()
            {
                ValueCountLimit = valueCountLimit
            };
        }

        /// <summary>
        /// Places this filter among the other ordered filters; lower values run earlier.
        /// </summary>
        public int Order { get; set; }

        /// <summary>
        /// Runs as an authorization filter, ahead of model binding, and installs a FormFeature
        /// built with the custom limit, so the form is later parsed under it. An existing feature
        /// whose Form is already read stays in place. All other FormOptions keep their defaults.
        /// </summary>
        public void OnAuthorization(AuthorizationFilterContext context)
        {
            var features = context.HttpContext.Features;
            var formFeature = features.Get<IFormFeature>();

            if (formFeature == null || formFeature.Form == null)
            {
                features.Set<IFormFeature>(new FormFeature(context.HttpContext.Request, _formOptions));
            }
        }
    }
}
