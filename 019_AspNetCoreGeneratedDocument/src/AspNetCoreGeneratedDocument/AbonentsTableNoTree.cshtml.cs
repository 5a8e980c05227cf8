/*
 * Renders the account summary subscriber table without a tree. Two hidden inputs carry the search
 * text and the row count from ViewBag. A header row of fifteen columns follows, with captions from
 * the Resource strings, and the table body holds only a hidden placeholder row. Every column after
 * the first passes one entry of ViewBag.columnArray through CustomerServicesManager.BoolToHidden
 * and writes the result into its header cell's opening tag. When ViewBag.Count equals zero, an
 * empty-state notice follows the table. The page ends with two script tags whose src paths go
 * through a URL tag helper and carry the current tick count as a query string.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Linq;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.Localization;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Models;
    using QuataRo.Tariscope.WebAdministration.LDAP.Managers;
    using QuataRo.Tariscope.WebAdministration.LDAP.Models;
    using QuataRo.Tariscope.Syncronization;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.FlowCollector.Configuration;
    using QuataRo.Tariscope.WebAdministration.TCX.Integration;
    using QuataRo.Tariscope.WebAdministration.Mailer;
    using QuataRo.Tariscope.Common;
    using QuataRo.Tariscope.WebAdministration.Settings;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews;
    using QuataRo.Tariscope.WebAdministration.Reporting.Models;
    using Newtonsoft.Json;
    #line default
    #line hidden
    #line 1 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"

    #line default
    #line hidden
    #line 3 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;

    #line default
    #line hidden
    /// <summary>
    /// Records SHA-256 checksums of the view file and the shared imports file, which the Razor
    /// hosting layer can compare against the files on disk.
    /// </summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"8159112b8facfa92d5a50c100850bf96dd735c06e656102d839a0a914f05bec9", @"/Views/AccountSummary/AbonentsTableNoTree.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_AccountSummary_AbonentsTableNoTree : Microsoft.AspNetCore.Mvc.Razor.RazorPage<dynamic>
    {
        #line hidden
        #pragma warning disable 0649
        /// <summary>
        /// Holds the context of the tag helper element being processed; each Begin call on the
        /// scope manager replaces it and each End call restores the previous one.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        #pragma warning restore 0649
        /// <summary>
        /// One runner is shared by both script elements; it executes whatever tag helpers have been
        /// added to the context it is given.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
        #pragma warning disable 0169
        private string __tagHelperStringValueBuffer;
        #pragma warning restore 0169
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        /// <summary>
        /// Created lazily on first use and bound to StartTagHelperWritingScope and
        /// EndTagHelperWritingScope, so tag helper child content is captured in its own buffer
        /// instead of going straight to the page output.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __tagHelperScopeManager
        {
            get
            {
                if (__backed__tagHelperScopeManager == null)
                {
                    __backed__tagHelperScopeManager = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// Reassigned for each script element, with a fresh instance from CreateTagHelper each
        /// time, so no state carries over from the first element to the second.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        #pragma warning disable 1998
        /// <summary>
        /// Writes the whole page strictly in document order, so moving a statement moves the
        /// matching markup in the HTML that is sent.
        /// </summary>
        public async override Task ExecuteAsync()
        {
            WriteLiteral("\r\n<style>\r\n    .selected {\r\n        color: whitesmoke !important;\r\n    }\r\n</style>\r\n\r\n<input id=\"SearchParam\" hidden type=\"text\"");
            // Begin, value and End calls must stay paired. With a single value, a null
            // ViewBag.Search makes Razor drop the whole value attribute rather than write an empty
            // one; a non-null value is HTML-encoded.
            BeginWriteAttribute("value", " value=\"", 180, "\"", 203, 1);
#line 29 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
WriteAttributeValue("", 188, ViewBag.Search, 188, 15, false);

#line default
#line hidden
            EndWriteAttribute();
            WriteLiteral(" />\r\n<input id=\"Count\" hidden type=\"number\"");
            // Same single-value rule as the search input: a null ViewBag.Count leaves the Count
            // input with no value attribute at all.
            BeginWriteAttribute("value", " value=\"", 247, "\"", 269, 1);
#line 30 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
WriteAttributeValue("", 255, ViewBag.Count, 255, 14, false);

#line default
#line hidden
            EndWriteAttribute();
            // The Name column has no BoolToHidden call, so it is always written without extra
            // attribute text, and index 0 of columnArray is never read by this page.
            WriteLiteral(" />\r\n\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-ab\" class=\"table tableSM table-bordered table-tariscope table-condensed treeTable\">\r\n        <thead>\r\n            <tr>\r\n                <th data-name=\"Name\">");
#line 34 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                Write(Resource.SubscriberTableFullName);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"Number\" ");
#line 35 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                  // The columnArray index follows the column position: Number uses
                                  // 1, Rate 2, and so on up to NumberDescription at 14. The result
                                  // is written before the closing angle bracket, so it lands
                                  // inside the opening tag; Write HTML-encodes a plain string.
                                  Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
            WriteLiteral(">");
#line 35 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                              Write(Resource.SubscriberTableFullExtension);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"Rate\" ");
#line 36 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
            WriteLiteral(">");
#line 36 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                           Write(Resource.SubscriberTableFullPlan);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"NumberCount\" ");
#line 37 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                        Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
            WriteLiteral(">");
#line 37 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                     Write(Resource.SubscriberTableFullTotalExtensions);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"ID\" ");
#line 38 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                              Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
            // Unlike the other captions, the ID header is fixed literal text and is not taken from
            // Resource.
            WriteLiteral(">ID</th>\r\n                <th data-name=\"Description\" ");
#line 39 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                        Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
            WriteLiteral(">");
#line 39 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                     Write(Resource.SubscriberTableFullDescription);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"Contract\" ");
#line 40 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                   Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
            WriteLiteral(">");
#line 40 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                               Write(Resource.SubscriberTableFullContract);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"Balance\" ");
#line 41 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                  Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
            WriteLiteral(">");
#line 41 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                              Write(Resource.SubscriberTableFullBalance);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"Information\" ");
#line 42 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                     Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
            WriteLiteral(">");
#line 42 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                Write(Resource.SubscriberTableFullInfo);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"AllNumbers\" ");
#line 43 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
            WriteLiteral(">");
#line 43 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                 Write(Resource.SubscriberTableFullAllExtensions);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"ContractDate\" ");
#line 44 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                        Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[10]));

#line default
#line hidden
            WriteLiteral(">");
#line 44 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                     Write(Resource.SubscriberTableFullContractDate);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"DateOn\" ");
#line 45 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                 Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[11]));

#line default
#line hidden
            WriteLiteral(">");
#line 45 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                 Write(Resource.SubscriberTableFullConnDate);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"DateOff\" ");
#line 46 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                  Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[12]));

#line default
#line hidden
            WriteLiteral(">");
#line 46 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                  Write(Resource.SubscriberTableFullDisDate);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"AccountID\" ");
#line 47 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                     Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[13]));

#line default
#line hidden
            WriteLiteral(">");
#line 47 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                         Write(Resource.SubscriberTableFullAccount);

#line default
#line hidden
            WriteLiteral("</th>\r\n                <th data-name=\"NumberDescription\" ");
#line 48 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                           Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[14]));

#line default
#line hidden
            WriteLiteral(">");
#line 48 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                                                             Write(Resource.SubscriberTableFullExtensionDescription);

#line default
#line hidden
            // The body contains only a hidden row marked data-id first; no data rows are produced
            // on the server by this page.
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n            <tr data-id=\"first\" hidden></tr>\r\n        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#line 55 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
 // Evaluated at run time through dynamic binding. The empty-state notice appears only when Count
 // equals zero; any other value skips it, while the table header is written in every case.
 if (ViewBag.Count == 0)
{

#line default
#line hidden
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#line 57 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
                                                    Write(Resource.WellEmpty);

#line default
#line hidden
            WriteLiteral("</div></div>\r\n");
#line 58 "/Views/AccountSummary/AbonentsTableNoTree.cshtml"
}

#line default
#line hidden
            // Opens a scope for a script element written with both start and end tags. The long
            // string is a unique key for this element, and the empty lambda means it has no child
            // content.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "8159112b8facfa92d5a50c100850bf96dd735c06e656102d839a0a914f05bec918692", async() => {
            }
            );
            // The URL resolution helper rewrites a src that starts with the tilde into a path
            // under the application's base path, so the script still loads when the site runs
            // under a virtual directory.
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // The src is assembled from two parts, a literal path ending in a question mark
            // followed by the tick count, and is declared with double-quote style.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 2876, "~/js/AccountSummary/share.js?", 2876, 29, true);
            // Because Ticks changes on every render, the URL differs per request. For example, a
            // tick value of 123 gives ~/js/AccountSummary/share.js?123, so a browser cache entry
            // for an earlier URL is not reused.
            AddHtmlAttributeValue("", 2905, DateTime.Now.Ticks, 2905, 19, false);
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // The helpers run first. If none of them replaced the content, SetOutputContentAsync
            // renders the element's own child content, which is empty here, into the output.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            // Emits the finished script element, including the resolved src attribute, into the
            // page.
            Write(__tagHelperExecutionContext.Output);
            // Every Begin must be matched by End before the next element; End hands back the
            // enclosing context, which is how the second script starts from a clean scope.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            WriteLiteral("\r\n");
            // Placed after share.js in the markup, so a browser runs tableNoTree.js after share.js
            // when neither tag is marked async or defer.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "8159112b8facfa92d5a50c100850bf96dd735c06e656102d839a0a914f05bec920355", async() => {
            }
            );
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 2950, "~/js/AccountSummary/tableNoTree.js?", 2950, 35, true);
            // Uses the same tick-count query string as the first script, so both URLs change on
            // every render.
            AddHtmlAttributeValue("", 2985, DateTime.Now.Ticks, 2985, 19, false);
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
        }
        #pragma warning restore 1998
        /// <summary>
        /// These properties are assigned by the framework when the page is activated, which is why
        /// their setters are private; nothing in ExecuteAsync reads them directly.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<dynamic> Html { get; private set; }
    }
}
#pragma warning restore 1591
