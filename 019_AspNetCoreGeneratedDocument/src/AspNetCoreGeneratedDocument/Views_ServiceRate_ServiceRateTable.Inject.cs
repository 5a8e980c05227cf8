/*
 * Declares the helpers that the page rendering a List<ProviderRateModel> (ServiceRateTable) relies
 * on. The two checksum attributes link the class to its own markup file and to the shared
 * _ViewImports file. Each property carries RazorInject, so the Razor page activator assigns it
 * from the request's services before the page runs.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Linq;
    using global::System.Threading.Tasks;
    using global::Microsoft.AspNetCore.Mvc;
    using global::Microsoft.AspNetCore.Mvc.Rendering;
    using global::Microsoft.AspNetCore.Mvc.ViewFeatures;
#nullable restore
    using global::QuataRo.Tariscope.WebAdministration.Models;

    #line default
    #line hidden
#line 1 "/Views/ServiceRate/ServiceRateTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#line 2 "/Views/ServiceRate/ServiceRateTable.cshtml"

#line default
#line hidden
    using QuataRo.Tariscope.WebAdministration.TariscopeViews;
    using Microsoft.Extensions.Configuration;
    using Microsoft.Extensions.Logging;
    using QuataRo.Tariscope.WebAdministration.LDAP;

    #line default
    #line hidden
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"b197c388c565795b5d940b9a56bfe09e1da2ef42f8d9abcd1a5c3c871d016aae", @"/Views/ServiceRate/ServiceRateTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_ServiceRate_ServiceRateTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<ProviderRateModel>>
    {
        #line hidden
        /// <summary>
        /// Turns lambda expressions over the model into ModelExpression objects, which tag helpers
        /// such as asp-for read. The private setter leaves assignment to the activator alone.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        /// <summary>
        /// Builds action and route links for the current request. It is null until the activator
        /// runs, so it cannot be used from a constructor.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        /// <summary>
        /// Lets the markup invoke view components by name or type.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        /// <summary>
        /// Serializes values into the page, for example to hand data to script.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// Typed to List&lt;ProviderRateModel&gt;, so lambda helpers see the whole list as their
        /// model. If the page's model type changes, this type argument must change to match.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<List<ProviderRateModel>> Html { get; private set; }
    }
}
namespace asp
{
    #line hidden
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Linq;
    using global::System.Threading.Tasks;
    using global::Microsoft.AspNetCore.Mvc;
    using global::Microsoft.AspNetCore.Mvc.Rendering;
    using global::Microsoft.AspNetCore.Mvc.ViewFeatures;
}
#pragma warning restore 1591
