/*
 * Defines the shared imports page for the Views folder. Its using directives and injected helpers
 * carry over to each view beneath it, and its own ExecuteAsync writes nothing. The model is
 * dynamic because no specific model type applies at this level. Importing views such as
 * ServiceRateTable declare the same five helper properties, each bound to its own model type.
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
#line 1 "/Views/_ViewImports.cshtml"

#line default
#line hidden
#line 2 "/Views/_ViewImports.cshtml"

#line default
#line hidden
#line 3 "/Views/_ViewImports.cshtml"
    using System.Security.Claims;

#line default
#line hidden
#line 4 "/Views/_ViewImports.cshtml"
    using System.Text.Encodings.Web;

#line default
#line hidden
#line 5 "/Views/_ViewImports.cshtml"
    using System.Threading.Tasks;

#line default
#line hidden
#line 6 "/Views/_ViewImports.cshtml"
    using Microsoft.AspNetCore.Mvc.Rendering;

#line default
#line hidden
#line 7 "/Views/_ViewImports.cshtml"
    using Microsoft.AspNetCore.Mvc.ViewFeatures;

#line default
#line hidden
#line 8 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
#line 9 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#line 10 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.LDAP;

#line default
#line hidden
#line 11 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;

#line default
#line hidden
#line 12 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.TCX.Integration;

#line default
#line hidden
#line 13 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;

#line default
#line hidden
#line 14 "/Views/_ViewImports.cshtml"

#line default
#line hidden
    using QuataRo.Tariscope.WebAdministration.TariscopeViews;
    using Microsoft.Extensions.Configuration;
    using Microsoft.Extensions.Logging;
    using Microsoft.AspNetCore.Hosting;

    #line default
    #line hidden
    /// <summary>
    /// This SHA256 value is the one the ServiceRateTable page also carries for
    /// /Views/_ViewImports.cshtml. That match ties the page to this imports content.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"SHA256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views__ViewImports : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<dynamic>
    {
        #pragma warning disable 1998
        /// <summary>
        /// The body is empty, so rendering this page emits nothing. Warning 1998 is disabled around
        /// it because an async method with no await would otherwise raise it.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
        }
        #pragma warning restore 1998
        /// <summary>
        /// As on the importing views, the activator fills this property and the others below from
        /// the request's service provider after construction.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        /// <summary>
        /// Produces URLs relative to the current request's routing data.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        /// <summary>
        /// Invokes view components from markup.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        /// <summary>
        /// Encodes values as JSON for embedding in the page.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// IHtmlHelper&lt;dynamic&gt; matches RazorPage&lt;dynamic&gt;, so model member access
        /// through it is resolved at run time rather than checked at compile time.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<dynamic> Html { get; private set; }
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
