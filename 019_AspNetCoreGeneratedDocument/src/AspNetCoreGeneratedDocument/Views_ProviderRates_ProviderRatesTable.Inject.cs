/*
 * Declares the services a provider-rates table page receives by injection, with the HTML helper
 * typed to a list of provider rate models. Page code can read these properties, but the private
 * setters leave assignment to the activator.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;

    /// <summary>
    /// The injected half of the page: the view activator fills these before ExecuteAsync runs.
    /// </summary>
    internal sealed partial class Views_ProviderRates_ProviderRatesTable
    {
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// Uses List&lt;ProviderRateModel&gt;, the same list type as the service rate table page,
        /// so rate expressions resolve the same way on both pages.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<global::System.Collections.Generic.List<global::QuataRo.Tariscope.WebAdministration.Models.ProviderRateModel>> Html { get; private set; }
    }
}
#pragma warning restore 1591
