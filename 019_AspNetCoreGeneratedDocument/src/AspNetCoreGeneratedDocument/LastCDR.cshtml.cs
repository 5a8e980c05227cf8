/*
 * Renders the page showing the latest call records for one observer, whose name comes from
 * ViewBag.Name and appears in a hidden input, the heading, tooltips and a setup link. ExecuteAsync
 * writes the markup top to bottom as HTML literals, HTML-encoded values and tag-helper elements.
 * Each tag-helper element follows the same cycle: open a scope, attach helpers and attributes, run
 * them, write their output and close the scope. The scope manager and the current execution
 * context are shared by every one of these cycles, so each Begin must be matched by an End before
 * the next element opens. Localized text comes from Resources.Resource, and the stylesheet and
 * script URLs get a per-request tick count so their query string changes on every render.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Threading.Tasks;
    using Resources = QuataRo.Tariscope.WebAdministration.Resources;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.TagHelpers;
    using Microsoft.AspNetCore.Mvc.Razor.TagHelpers;
#line 3 "/Views/ObserversLastCdr/LastCDR.cshtml"
    using Microsoft.AspNetCore.Html;

#line default
#line hidden
#line 4 "/Views/ObserversLastCdr/LastCDR.cshtml"
    using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
#line 2 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#line 1 "/Views/ObserversLastCdr/LastCDR.cshtml"

#line default
#line hidden
    /// <summary>
    /// Tags the class with a SHA-256 checksum for each of the two named view paths, one attribute
    /// per path.
    /// </summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"20c3acd81d6a65498217c17de90a27955eece70d9b41401c4a5c8eff2d5d68d4", @"/Views/ObserversLastCdr/LastCDR.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_ObserversLastCdr_LastCDR : Microsoft.AspNetCore.Mvc.Razor.RazorPage<dynamic>
    {
        /// <summary>
        /// Static attribute values reused on each render; __tagHelperAttribute_2 (action "Index")
        /// is shared by both breadcrumb anchors, each paired with its own controller attribute.
        /// </summary>
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_0 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("rel", new HtmlString("stylesheet"), Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_1 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("asp-controller", "Home", Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_2 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("asp-action", "Index", Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        private static readonly Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_3 = new Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("asp-controller", "Observers", Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Context of the tag-helper element currently being built; it is replaced by each Begin
        /// call and restored to the enclosing context by each End call.
        /// </summary>
        private Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        private Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
        #pragma warning disable 169
        private string __tagHelperStringValueBuffer;
        #pragma warning restore 169
        /// <summary>
        /// Backing store for the scope manager below; it stays null until the first element that
        /// needs it.
        /// </summary>
        private Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        /// <summary>
        /// Creates the scope manager on first access and wires it to the page's
        /// Start/EndTagHelperWritingScope, so child content captured inside a tag-helper element is
        /// buffered instead of written straight to the response.
        /// </summary>
        private Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __tagHelperScopeManager
        {
            get
            {
                if (__backed__tagHelperScopeManager == null)
                {
                    __backed__tagHelperScopeManager = new Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// Helper instance fields are reassigned for every element that uses them, so each holds
        /// only the helper of the last such element.
        /// </summary>
        private Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        private Microsoft.AspNetCore.Mvc.TagHelpers.AnchorTagHelper __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper;

        public Views_ObserversLastCdr_LastCDR()
        {
        }

        #pragma warning disable 1998
        /// <summary>
        /// Writes the whole page in document order; no model is used, since the class is a
        /// RazorPage&lt;dynamic&gt; and all page data comes from ViewBag and resource strings.
        /// </summary>
        public override async Task ExecuteAsync()
        {
            WriteLiteral("<input id=\"OBSName\" type=\"text\" hidden");
            // Opens the value attribute with one value part; the part written below is
            // non-literal, so ViewBag.Name is HTML-encoded before it lands in the hidden input
            // with id OBSName.
            BeginWriteAttribute("value", " value=\"", 38, "\"", 59, 1);
#line 5 "/Views/ObserversLastCdr/LastCDR.cshtml"
WriteAttributeValue("", 46, ViewBag.Name, 46, 13, false);

#line default
#line hidden
            EndWriteAttribute();
            WriteLiteral(" />\r\n\r\n");
#line 7 "/Views/ObserversLastCdr/LastCDR.cshtml"
  
    // Stores the title in ViewBag rather than writing it, so it adds nothing to the output here;
    // for example, a CurrentJournal text of "Journal" and a name of "Main" give "Journal | Main".
    ViewBag.Title = string.Format("{0} | {1}", Resources.Resource.CurrentJournal, ViewBag.Name);

#line default
#line hidden
            WriteLiteral("\r\n");
            // Opens a start-tag-only link element; the empty lambda is its child content, which a
            // tag without an end tag cannot have.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("link", Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagOnly, "20c3acd81d6a65498217c17de90a27955eece70d9b41401c4a5c8eff2d5d68d46145", async() => {
            }
            );
            // UrlResolutionTagHelper rewrites the "~/" prefix in href to the application's base
            // path.
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            __tagHelperExecutionContext.AddHtmlAttribute(__tagHelperAttribute_0);
            // href is built from two parts: the literal path and the current DateTime.Now.Ticks,
            // so the stylesheet URL gets a new query value on every request and a cached copy
            // under an older URL is not reused.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "href", 2, Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 174, "~/css/TariscopeTasks.css?", 174, 25, true);
#line 10 "/Views/ObserversLastCdr/LastCDR.cshtml"
AddHtmlAttributeValue("", 199, DateTime.Now.Ticks, 199, 19, false);

#line default
#line hidden
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // Runs the attached helpers; only when none of them replaced the content is the
            // child-content lambda executed to fill it.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            // Closes this element's scope and returns to the enclosing context, which must happen
            // before the next Begin call.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            WriteLiteral("\r\n\r\n<section>");
            WriteLiteral("\r\n    <section class=\"content-header\">\r\n        <i id=\"BackTo\" class=\"fa fa-arrow-left inline\" style=\"font-size: large; margin-right: 5px; cursor:pointer; bottom: 2px; position: relative;\" data-toggle=\"tooltip\"");
            BeginWriteAttribute("title", " title=\"", 443, "\"", 486, 1);
#line 14 "/Views/ObserversLastCdr/LastCDR.cshtml"
// Non-literal attribute value, so the resource text is HTML-encoded inside the title attribute of
// the back arrow.
WriteAttributeValue("", 451, Resources.Resource.BackToObserversManagement, 451, 35, false);

#line default
#line hidden
            EndWriteAttribute();
            WriteLiteral("></i>\r\n        <h1 class=\"inline\"> ");
#line 15 "/Views/ObserversLastCdr/LastCDR.cshtml"
       // Write HTML-encodes its argument, so the log caption and the dynamic ViewBag.Name below
       // are escaped in the heading.
       Write(Resources.Resource.JobsMenu_Log);

#line default
#line hidden
            WriteLiteral(" (");
#line 15 "/Views/ObserversLastCdr/LastCDR.cshtml"
                                             Write(ViewBag.Name);

#line default
#line hidden
            WriteLiteral(@")</h1>
        <ol class=""breadcrumb"">
            <li>");
            // Breadcrumb anchor to Home/Index; its lambda supplies the icon and the localized
            // "Home" text as the link body.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("a", Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "20c3acd81d6a65498217c17de90a27955eece70d9b41401c4a5c8eff2d5d68d49504", async() => {
                WriteLiteral("<i class=\"fa fa-home\"></i> ");
#line 17 "/Views/ObserversLastCdr/LastCDR.cshtml"
                                                      Write(Resources.Resource.Home);

#line default
#line hidden
            }
            );
            __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper = CreateTagHelper<Microsoft.AspNetCore.Mvc.TagHelpers.AnchorTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper);
            // Setting Controller and Action on the helper lets it build the href from routing; the
            // same attributes are also recorded on the context so the helper sees them as bound
            // attributes.
            __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper.Controller = (string)__tagHelperAttribute_1.Value;
            __tagHelperExecutionContext.AddTagHelperAttribute(__tagHelperAttribute_1);
            __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper.Action = (string)__tagHelperAttribute_2.Value;
            __tagHelperExecutionContext.AddTagHelperAttribute(__tagHelperAttribute_2);
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            WriteLiteral("</li>\r\n            ");
            WriteLiteral("<li>");
            // Second breadcrumb anchor, to the Index action of the Observers controller, with its
            // own icon and text.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("a", Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "20c3acd81d6a65498217c17de90a27955eece70d9b41401c4a5c8eff2d5d68d411281", async() => {
                WriteLiteral("<i class=\"fa fa-cog\"></i> ");
#line 18 "/Views/ObserversLastCdr/LastCDR.cshtml"
                                                     Write(Resources.Resource.ObserverManagement);

#line default
#line hidden
            }
            );
            // A fresh AnchorTagHelper is created here, so values set for the Home link do not
            // carry over to this one.
            __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper = CreateTagHelper<Microsoft.AspNetCore.Mvc.TagHelpers.AnchorTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper);
            __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper.Controller = (string)__tagHelperAttribute_3.Value;
            __tagHelperExecutionContext.AddTagHelperAttribute(__tagHelperAttribute_3);
            __Microsoft_AspNetCore_Mvc_TagHelpers_AnchorTagHelper.Action = (string)__tagHelperAttribute_2.Value;
            __tagHelperExecutionContext.AddTagHelperAttribute(__tagHelperAttribute_2);
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            // Static markup for the box header, with a back button and a download button; the
            // download tooltip is a fixed English string, not a resource.
            WriteLiteral(@"</li>
            <li class=""active""></li>
        </ol>
    </section>

    <section class=""content"">
        <div class=""box box-success"">
            <div id=""logHead"" class=""box-header ui-sortable-handle"">
                <div id=""btn-tools"">
                    <button id=""btnBack"" type=""button"" class=""btn btn-box-tool"" data-name=""Run"" data-toggle=""tooltip"" data-placement=""bottom""");
            // Tooltip for the back button, encoded the same way as the back arrow's title.
            BeginWriteAttribute("title", " title=\"", 1232, "\"", 1275, 1);
#line 27 "/Views/ObserversLastCdr/LastCDR.cshtml"
WriteAttributeValue("", 1240, Resources.Resource.BackToObserversManagement, 1240, 35, false);

#line default
#line hidden
            EndWriteAttribute();
            // The warning block starts hidden; its text and setup link are filled in below.
            WriteLiteral(@">
                        <i class=""fa fa-cog fa-lg""></i>
                    </button>

                    |

                    <button id=""btnLogDownload"" type=""button"" class=""btn btn-box-tool"" data-name=""Download"" data-toggle=""tooltip"" data-placement=""bottom"" title=""Download CDR"">
                        <i class=""fa fa-file-download fa-lg""></i>
                    </button>
                </div>
            </div>
            <div class=""box-body content"">
                <div id=""svcNotInstaled"" hidden class=""alert alert-warning alert-dismissible"" style=""color: #856404 !important; background-color: #fff3cd !important; border-color: #ffeeba !important;"">
                    <button type=""button"" class=""close"" data-dismiss=""alert"">&times;</button>
                    <strong>");
#line 41 "/Views/ObserversLastCdr/LastCDR.cshtml"
                       Write(Resources.Resource.CurrencyRateCaution);

#line default
#line hidden
            WriteLiteral("</strong> ");
#line 41 "/Views/ObserversLastCdr/LastCDR.cshtml"
                                                         Write(Resources.Resource.JobSvcNotInstalled);

#line default
#line hidden
            WriteLiteral(" <a");
            // href has two parts: the literal "/Observers/Setup/" and the encoded observer name,
            // so a name of "Main" yields "/Observers/Setup/Main".
            BeginWriteAttribute("href", " href=\"", 2153, "\"", 2190, 2);
            WriteAttributeValue("", 2160, "/Observers/Setup/", 2160, 17, true);
#line 41 "/Views/ObserversLastCdr/LastCDR.cshtml"
WriteAttributeValue("", 2177, ViewBag.Name, 2177, 13, false);

#line default
#line hidden
            EndWriteAttribute();
            WriteLiteral(" style=\"color: #004085 !important; cursor: pointer !important\">");
#line 41 "/Views/ObserversLastCdr/LastCDR.cshtml"
                                                                                                                                                Write(Resources.Resource.JobSvcNotInstalledClickHere);

#line default
#line hidden
            WriteLiteral("</a> ");
#line 41 "/Views/ObserversLastCdr/LastCDR.cshtml"
                                                                                                                                                                                                Write(Resources.Resource.JobSvcNotInstalledToGoSettings);

#line default
#line hidden
            // Closes the warning and adds an empty LogContainer div, which receives no content
            // from this class.
            WriteLiteral(@"
                </div>
                <div id=""LogContainer"">

                </div>
            </div>
        </div>
        <a href=""#"" class=""go-top"">");
#line 48 "/Views/ObserversLastCdr/LastCDR.cshtml"
                               // Localized text for the go-top anchor, which points at "#".
                               Write(Resources.Resource.GoTop);

#line default
#line hidden
            WriteLiteral("</a>\r\n    </section>\r\n</section>");
            WriteLiteral("\r\n\r\n");
            // Script element with start and end tags but an empty body; its src is built below.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "20c3acd81d6a65498217c17de90a27955eece70d9b41401c4a5c8eff2d5d68d417935", async() => {
            }
            );
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // Same two-part pattern as the stylesheet: the resolved "~/" path plus the tick count,
            // giving the script a per-request query string.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 2564, "~/js/Observers/lastcdr.js?", 2564, 26, true);
#line 52 "/Views/ObserversLastCdr/LastCDR.cshtml"
AddHtmlAttributeValue("", 2590, DateTime.Now.Ticks, 2590, 19, false);

#line default
#line hidden
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            // The last End call leaves the scope stack as it was before the page's first Begin.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
        }
        #pragma warning restore 1998
        /// <summary>
        /// Properties marked RazorInject are set by the view engine when it activates the page,
        /// before ExecuteAsync runs; private setters keep other code from replacing them.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<dynamic> Html { get; private set; }
    }
}
#pragma warning restore 1591
