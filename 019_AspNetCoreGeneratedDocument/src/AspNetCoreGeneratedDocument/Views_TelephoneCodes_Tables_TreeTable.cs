/*
 * Renders the telephone codes page as a tree table: inline styles, two hidden inputs holding
 * localized "empty" and "loading" texts, a table whose header columns and body rows depend on
 * ViewBag.IsProviderView, an empty-state notice when the model list has no items, and a script tag
 * for treeTable.js. Each sortable header cell gets a mark from AddSortMark, driven by
 * ViewBag.SortColName and ViewBag.SortDir. The body rows come entirely from
 * DrawTelephoneCodeTreePlusTarif or DrawTelephoneCodeTree. The script tag runs through
 * UrlResolutionTagHelper between a scope Begin and End, which must stay paired and in that order.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Dynamic;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Text.Encodings.Web;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Razor;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
    using QuataRo.Tariscope.DAL;
    using QuataRo.Tariscope.WebAdministration;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using QuataRo.Tariscope.WebAdministration.Resources;
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"8f709cebfff564d851a598570120760af36cef3e856892e855604009a93579f6", @"/Views/TelephoneCodes/Tables/TreeTable.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_TelephoneCodes_Tables_TreeTable : Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<TelephoneCodeInfo>>
    {
        /// <summary>
        /// Context of the tag helper element being rendered; it is valid only between the scope
        /// manager's Begin and End calls.
        /// </summary>
        private TagHelperExecutionContext __tagHelperExecutionContext;
        private string __tagHelperStringValueBuffer;
        /// <summary>
        /// Executes the helpers attached to the current execution context.
        /// </summary>
        private TagHelperRunner __tagHelperRunner = new TagHelperRunner();
        private TagHelperScopeManager __backed__tagHelperScopeManager = null;
        /// <summary>
        /// Created lazily on first access and bound to the page's writing-scope methods, so tag
        /// helper content is buffered rather than written straight to the response.
        /// </summary>
        private TagHelperScopeManager __tagHelperScopeManager
        {
            get
            {
                if (__backed__tagHelperScopeManager == null)
                {
                    __backed__tagHelperScopeManager = new TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// Assigned afresh on each render, just before the script element is processed.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        #pragma warning disable 1998
        /// <summary>
        /// Writes the page strictly in document order; the only awaited work is the script tag
        /// helper near the end.
        /// </summary>
        public override async Task ExecuteAsync()
        {
            // The .selected rule overrides the muted grey so muted text stays readable inside a
            // selected row.
            WriteLiteral("\r\n<style>\r\n    .emptyRow {\r\n        text-align: center;\r\n        font-style: italic;\r\n    }\r\n\r\n    .mutedText {\r\n        color: #777 !important;\r\n        font-style: italic !important;\r\n    }\r\n\r\n    .selected > td > span.mutedText {\r\n        color: whitesmoke !important;\r\n    }\r\n</style>\r\n\r\n<input id=\"emptyLabel\" type=\"text\"");
            // Opens a value attribute with one dynamic part.
            BeginWriteAttribute("value", " value=\"", 430, "\"", 457, 1);
#nullable restore
#line 23 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
// The final false marks the value as non-literal, so the localized text is HTML-encoded before it
// is written into the attribute.
WriteAttributeValue("", 438, Resource.WellEmpty, 438, 19, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" hidden />\r\n<input id=\"loadingLabel\" type=\"text\"");
            BeginWriteAttribute("value", " value=\"", 506, "\"", 531, 1);
#nullable restore
#line 24 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
// The same encoding applies here; the input is hidden, so this text is only reachable through the
// element id.
WriteAttributeValue("", 514, Resource.Loading, 514, 17, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(@" hidden />

<div class=""table-responsive"">
    <table id=""tariscope-tlphc"" class=""table tableSM table-bordered table-tariscope tree"">
        <thead>
            <tr>
                <th data-thname=""Name"">");
#nullable restore
#line 30 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                 Write(Resource.Name);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 30 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                              // ViewBag is dynamic, so this call is bound at run
                                              // time and receives the column key plus the current
                                              // sort column and direction; the helper decides from
                                              // these what mark, if any, appears.
                                              Write(TariscopeSortHelper.AddSortMark(Html, "Name", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Code\">");
#nullable restore
#line 31 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                 Write(Resource.Code);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 31 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                             Write(TariscopeSortHelper.AddSortMark(Html, "Code", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n");
#nullable restore
#line 32 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                 // ViewBag.IsProviderView is used as a bool; a missing or null value cannot
                 // convert to bool and fails at run time. The provider branch adds rate, category,
                 // call type and a hidden ID column, while the other branch adds from date, to
                 // date and a visible ID column.
                 if(ViewBag.IsProviderView)
                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                    <th data-thname=\"RateName\">");
#nullable restore
#line 34 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                          Write(Resource.DestinationCodesTableRate);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 34 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                                       Write(TariscopeSortHelper.AddSortMark(Html, "RateName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th data-thname=\"CategoryName\">");
#nullable restore
#line 35 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                              Write(Resource.Category);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 35 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                      Write(TariscopeSortHelper.AddSortMark(Html, "CategoryName", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th data-thname=\"CallType\">");
#nullable restore
#line 36 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                           Write(Resource.CallType);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 36 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                     Write(TariscopeSortHelper.AddSortMark(Html, "CallType", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th hidden>");
#nullable restore
#line 37 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                         // This ID header has no data-thname and no sort mark, unlike the ID
                         // header in the other branch.
                         Write(Resource.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n");
#nullable restore
#line 38 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                }
               else 
                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                    <th data-thname=\"FromDate\">");
#nullable restore
#line 40 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                         Write(Resource.FromDate);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 40 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                   Write(TariscopeSortHelper.AddSortMark(Html, "FromDate", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th data-thname=\"ToDate\">");
#nullable restore
#line 41 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                       Write(Resource.RatePlanesTableTo);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 41 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                          Write(TariscopeSortHelper.AddSortMark(Html, "ToDate", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th data-thname=\"ID\">");
#nullable restore
#line 42 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                     Write(Resource.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 42 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                           Write(TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n");
#nullable restore
#line 43 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                }

#line default
#line hidden
#nullable disable
            WriteLiteral("            </tr>\r\n        </thead>\r\n        <tbody id=\"tariscope-body-tlphc\">\r\n");
#nullable restore
#line 46 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
             // Same flag as the header branch; both must agree so the rows the helper draws line
             // up with the header columns chosen above.
             if (ViewBag.IsProviderView)
            {
                

#line default
#line hidden
#nullable disable
#nullable restore
#line 48 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
           // The helper receives the page's Html helper and the whole model list and returns the
           // complete tbody rows.
           Write(TariscopeHtmlHelper.DrawTelephoneCodeTreePlusTarif(Html, Model));

#line default
#line hidden
#nullable disable
#nullable restore
#line 48 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                               
            }
            else
            {
                

#line default
#line hidden
#nullable disable
#nullable restore
#line 51 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
           // The non-provider tree, drawn from the same model list without the rate-related
           // columns.
           Write(TariscopeHtmlHelper.DrawTelephoneCodeTree(Html, Model));

#line default
#line hidden
#nullable disable
#nullable restore
#line 51 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                                    
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 55 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
 // Count() runs on the List model, so a null model throws here. An empty list leaves tbody empty
 // and adds the notice below the table instead.
 if (Model.Count() == 0)
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 57 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
                                                   Write(Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 58 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
}

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
            // Opens a tag helper scope for the script element; the body lambda is empty because
            // the script has no inline content.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "8f709cebfff564d851a598570120760af36cef3e856892e855604009a93579f616545", async() => {
            }
            );
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            // Attaching the URL resolution helper lets a leading ~ in src be turned into the
            // application-relative path.
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // src is built from two parts, a literal path ending in "?" and a tick count.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            // The true flag marks the path as literal text that is written without encoding.
            AddHtmlAttributeValue("", 2713, "~/js/TelephoneCodes/treeTable.js?", 2713, 33, true);
#nullable restore
#line 60 "/Views/TelephoneCodes/Tables/TreeTable.cshtml"
// DateTime.Now.Ticks changes on almost every request, so the script URL differs from one render to
// the next and a browser cannot reuse an older cached copy.
AddHtmlAttributeValue("", 2746, DateTime.Now.Ticks, 2746, 19, false);

#line default
#line hidden
#nullable disable
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            // When no helper has set the content, the element body is executed to fill it in; here
            // that body is empty.
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            // Closes the scope opened for the script; without this the page's writing scopes would
            // stay unbalanced.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            WriteLiteral("\r\n");
        }
        #pragma warning restore 1998
        /// <summary>
        /// These properties are injected before ExecuteAsync runs; Html is typed to the model list
        /// and is the helper passed to the sort and tree helpers above.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<List<TelephoneCodeInfo>> Html { get; private set; }
    }
}
#pragma warning restore 1591
