/*
 * Renders the account summary department table: a header row of fifteen named columns, one
 * collapsed tree row for each department in the model list, an empty-state notice when the list
 * has no items, and two script tags after the table. Every column except Name gets its visibility
 * from ViewBag.columnArray, indices 1 through 14, passed through
 * CustomerServicesManager.BoolToHidden. The header and each department row use the same indices in
 * the same order, so they stay aligned column for column. Tree state is carried only in data
 * attributes on each row, and every row starts closed and not loaded.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Mvc.TagHelpers;
    #nullable restore
    #line 1 "/Views/_ViewImports.cshtml"
    using System;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 2 "/Views/_ViewImports.cshtml"
    using System.Collections.Generic;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 3 "/Views/_ViewImports.cshtml"
    using System.Linq;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 4 "/Views/_ViewImports.cshtml"
    using System.Threading.Tasks;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 5 "/Views/_ViewImports.cshtml"
    using Microsoft.AspNetCore.Mvc;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 6 "/Views/_ViewImports.cshtml"
    using Microsoft.AspNetCore.Mvc.Rendering;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 7 "/Views/_ViewImports.cshtml"
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 9 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;
    
    #line default
    #line hidden
    #nullable disable
    #nullable restore
    #line 10 "/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;
    
    #line default
    #line hidden
    #nullable disable
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"84c4c37ca9ac2beca1dd6dc40829b3e1fe7b457ef090898d5c2119433e784bb9", @"/Views/AccountSummary/AbonentsTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed partial class Views_AccountSummary_AbonentsTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<AccountSummaryDepartmentModel>>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Writes the whole page in markup order, so moving a Write call moves that text in the
        /// HTML. The only awaits are the two script tag helper runs at the end, which is why the
        /// body is async. A null Model throws in the row loop before anything after the tbody is
        /// written.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            // The style block, the responsive wrapper, the table with id tariscope-ab and class
            // treeTable, and the opening of the header row are written as one literal. The Name
            // header cell follows, and it has no visibility call.
            WriteLiteral("\r\n<style>\r\n    .selected {\r\n        color: whitesmoke !important;\r\n    }\r\n</style>\r\n\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-ab\" class=\"table tableSM table-bordered table-tariscope table-condensed treeTable\">\r\n        <thead>\r\n            <tr>\r\n                <th data-name=\"Name\">");
            // Header captions come from the Resource class, so their text follows the resource
            // lookup rather than being fixed here.
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullName);
            WriteLiteral("</th>\r\n                <th data-name=\"Number\" ");
#nullable restore
#line 16 "/Views/AccountSummary/AbonentsTable.cshtml"
                                      // The result of BoolToHidden is written inside the opening
                                      // th tag, between the data-name attribute and the '>'
                                      // written next. It must therefore be text that is valid in
                                      // attribute position, or empty. Index 1 here pairs with the
                                      // Number body cell written with the same index further down.
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullExtension);
            WriteLiteral("</th>\r\n                <th data-name=\"Rate\" ");
#nullable restore
#line 17 "/Views/AccountSummary/AbonentsTable.cshtml"
                                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullPlan);
            WriteLiteral("</th>\r\n                <th data-name=\"NumberCount\" ");
#nullable restore
#line 18 "/Views/AccountSummary/AbonentsTable.cshtml"
                                       Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullTotalExtensions);
            WriteLiteral("</th>\r\n                <th data-name=\"ID\" ");
#nullable restore
#line 19 "/Views/AccountSummary/AbonentsTable.cshtml"
                            // The ID column uses index 4. Its caption, written next, is the
                            // literal text ID rather than a resource string.
                            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            // The header row closes after AccountID and NumberDescription, giving fifteen
            // data-name columns in the same order the body cells use below.
            WriteLiteral(">ID</th>\r\n                <th data-name=\"Description\" ");
#nullable restore
#line 20 "/Views/AccountSummary/AbonentsTable.cshtml"
                                       Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullDescription);
            WriteLiteral("</th>\r\n                <th data-name=\"Contract\" ");
#nullable restore
#line 21 "/Views/AccountSummary/AbonentsTable.cshtml"
                                     Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullContract);
            WriteLiteral("</th>\r\n                <th data-name=\"Balance\" ");
#nullable restore
#line 22 "/Views/AccountSummary/AbonentsTable.cshtml"
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullBalance);
            WriteLiteral("</th>\r\n                <th data-name=\"Information\" ");
#nullable restore
#line 23 "/Views/AccountSummary/AbonentsTable.cshtml"
                                       Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullInfo);
            WriteLiteral("</th>\r\n                <th data-name=\"AllNumbers\" ");
#nullable restore
#line 24 "/Views/AccountSummary/AbonentsTable.cshtml"
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullAllExtensions);
            WriteLiteral("</th>\r\n                <th data-name=\"ContractDate\" ");
#nullable restore
#line 25 "/Views/AccountSummary/AbonentsTable.cshtml"
                                        Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[10]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullContractDate);
            WriteLiteral("</th>\r\n                <th data-name=\"DateOn\" ");
#nullable restore
#line 26 "/Views/AccountSummary/AbonentsTable.cshtml"
                                  Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[11]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullConnDate);
            WriteLiteral("</th>\r\n                <th data-name=\"DateOff\" ");
#nullable restore
#line 27 "/Views/AccountSummary/AbonentsTable.cshtml"
                                   Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[12]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullDisDate);
            WriteLiteral("</th>\r\n                <th data-name=\"AccountID\" ");
#nullable restore
#line 28 "/Views/AccountSummary/AbonentsTable.cshtml"
                                     Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[13]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullAccount);
            WriteLiteral("</th>\r\n                <th data-name=\"NumberDescription\" ");
#nullable restore
#line 29 "/Views/AccountSummary/AbonentsTable.cshtml"
                                             Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[14]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
            Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullExtensionDescription);
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#nullable restore
#line 32 "/Views/AccountSummary/AbonentsTable.cshtml"
             // Writes one flat row for each department in list order. Nesting is expressed only
             // through the ID and ParentID attributes, not through the order of rows in the HTML.
             foreach (var item in Model)
            {

#line default
#line hidden
#nullable disable
            // data-id and data-departmentid below both take item.ID, and data-isdepartment is
            // fixed to true, because every row this view writes is a department row.
            WriteLiteral("                <tr data-id=\"");
#nullable restore
#line 33 "/Views/AccountSummary/AbonentsTable.cshtml"
                        Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" data-isdepartment=\"true\" data-departmentid=\"");
#nullable restore
#line 33 "/Views/AccountSummary/AbonentsTable.cshtml"
                                                                             Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" data-departmentparentid=\"");
#nullable restore
#line 33 "/Views/AccountSummary/AbonentsTable.cshtml"
                                                                                                      // ParentID becomes data-departmentparentid. It is
                                                                                                      // the only value on the row that links a department
                                                                                                      // to its parent in the tree.
                                                                                                      Write(item.ParentID);

#line default
#line hidden
#nullable disable
            // Every row starts with opened and loaded false, items 0, and departmentsloaded false.
            // A newly rendered table is therefore fully collapsed, with nothing below any
            // department loaded yet.
            WriteLiteral("\" data-opened=\"false\" data-loaded=\"false\" data-items=\"0\" data-departmentsloaded=\"false\">\r\n                    <th data-name=\"Name\" class=\'Tree\'>\r\n                        <span data-id=\"");
#nullable restore
#line 35 "/Views/AccountSummary/AbonentsTable.cshtml"
                                  // The expand span and the icon inside it both carry item.ID, so
                                  // a click that lands on either element can be traced back to the
                                  // same department. The icon starts as fa-plus to match the
                                  // closed state.
                                  Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" class=\"expandButton\" style=\"margin-left: 15px;\"><i data-id=\"");
#nullable restore
#line 35 "/Views/AccountSummary/AbonentsTable.cshtml"
                                                                                                           Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" class=\"fa fa-plus\"></i></span>\r\n                        <span class=\"descSpan\" style=\"margin-left: 5px;\">");
#nullable restore
#line 36 "/Views/AccountSummary/AbonentsTable.cshtml"
                                                     // Razor's Write HTML-encodes string values, so a
                                                     // department name containing markup characters shows
                                                     // as text rather than being parsed as HTML.
                                                     Write(item.Name);

#line default
#line hidden
#nullable disable
            WriteLiteral(@"</span>
                    </th>
                    <th data-name=""Number"" ");
#nullable restore
#line 38 "/Views/AccountSummary/AbonentsTable.cshtml"
                                      // The body cells repeat indices 1 through 14 in the same
                                      // order as the header. If an index changes in one place but
                                      // not the other, the visible body cells shift out of line
                                      // with their headers.
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"Rate\" ");
#nullable restore
#line 39 "/Views/AccountSummary/AbonentsTable.cshtml"
                                // As in the header, each visibility result is written inside the
                                // opening tag before the '>' that closes it.
                                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"NumberCount\" ");
#nullable restore
#line 40 "/Views/AccountSummary/AbonentsTable.cshtml"
                                       Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"ID\" ");
#nullable restore
#line 41 "/Views/AccountSummary/AbonentsTable.cshtml"
                                    // The ID cell uses the same index 4 as its header and, apart
                                    // from Name, is the only body cell with content. All other
                                    // body cells are empty placeholders.
                                    Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));

#line default
#line hidden
#nullable disable
            WriteLiteral(">");
#nullable restore
#line 41 "/Views/AccountSummary/AbonentsTable.cshtml"
                                                                          // item.ID is written a fourth time here, as the
                                                                          // visible cell text, in addition to the three
                                                                          // attributes above.
                                                                          Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                    <th data-name=\"Description\" ");
#nullable restore
#line 42 "/Views/AccountSummary/AbonentsTable.cshtml"
                                              Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"Contract\" ");
#nullable restore
#line 43 "/Views/AccountSummary/AbonentsTable.cshtml"
                                     Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[6]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"Balance\" ");
#nullable restore
#line 44 "/Views/AccountSummary/AbonentsTable.cshtml"
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[7]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"Information\" ");
#nullable restore
#line 45 "/Views/AccountSummary/AbonentsTable.cshtml"
                                       Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[8]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"AllNumbers\" ");
#nullable restore
#line 46 "/Views/AccountSummary/AbonentsTable.cshtml"
                                      Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[9]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"ContractDate\" ");
#nullable restore
#line 47 "/Views/AccountSummary/AbonentsTable.cshtml"
                                        Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[10]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"DateOn\" ");
#nullable restore
#line 48 "/Views/AccountSummary/AbonentsTable.cshtml"
                                  Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[11]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"DateOff\" ");
#nullable restore
#line 49 "/Views/AccountSummary/AbonentsTable.cshtml"
                                   Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[12]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"AccountID\" ");
#nullable restore
#line 50 "/Views/AccountSummary/AbonentsTable.cshtml"
                                     Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[13]));

#line default
#line hidden
#nullable disable
            WriteLiteral("></th>\r\n                    <th data-name=\"NumberDescription\" ");
#nullable restore
#line 51 "/Views/AccountSummary/AbonentsTable.cshtml"
                                             Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[14]));

#line default
#line hidden
#nullable disable
            // Closes the department row. The closing brace that follows ends the loop, so each
            // list item produces exactly one tr.
            WriteLiteral("></th>\r\n                </tr>\r\n");
#nullable restore
#line 53 "/Views/AccountSummary/AbonentsTable.cshtml"
            }

#line default
#line hidden
#nullable disable
            // The table is closed before the empty check, so the header row always renders even
            // when the list is empty.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 57 "/Views/AccountSummary/AbonentsTable.cshtml"
 // For a List, Count() returns the list's count. With zero departments, the output is a
 // header-only table followed by the WellEmpty notice. With one or more departments, no notice is
 // written.
 if (Model.Count() == 0)
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 59 "/Views/AccountSummary/AbonentsTable.cshtml"
                                                   // The empty-state text comes from the WellEmpty
                                                   // resource, placed inside a centred well.
                                                   Write(global::QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 60 "/Views/AccountSummary/AbonentsTable.cshtml"
}

#line default
#line hidden
#nullable disable
            // Opens a scope for a script element with start and end tags and an empty body
            // delegate. Begin must be paired with the End call further down, which restores the
            // outer context.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "84c4c37ca9ac2beca1dd6dc40829b3e1fe7b457ef090898d5c2119433e784bb927344", async() => {
            }
            );
            // The URL resolution tag helper rewrites a src value that starts with ~/ into a path
            // under the application's base path.
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // Declares that the src attribute is built from two values. The count must match the
            // two AddHtmlAttributeValue calls that follow.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            // The first part of src is the literal script path, ending in a question mark so the
            // next value becomes the query string.
            AddHtmlAttributeValue("", 4996, "~/js/AccountSummary/share.js?", 4996, 29, true);
#nullable restore
#line 61 "/Views/AccountSummary/AbonentsTable.cshtml"
// Appends the current DateTime.Now.Ticks as the query. For example, at tick value 123 the src
// becomes ~/js/AccountSummary/share.js?123 before the ~/ is resolved, so the URL is different on
// each request.
AddHtmlAttributeValue("", 5025, System.DateTime.Now.Ticks, 5025, 19, false);

#line default
#line hidden
#nullable disable
            // Closes the attribute so the two parts are combined into a single src value before
            // the tag helper runs.
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // Runs the attached tag helper, which resolves the ~/ path in src.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            // If the tag helper did not set the content itself, the empty child delegate is run so
            // the element still gets its start and end tags.
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            // Writes the finished script element, then ends the scope so the next element starts
            // from a clean context.
            Write(__tagHelperExecutionContext.Output);
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            WriteLiteral("\r\n");
            // The second script uses the same steps for tableWithTree.js. It is written after
            // share.js, so the browser meets the two scripts in that order.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "84c4c37ca9ac2beca1dd6dc40829b3e1fe7b457ef090898d5c2119433e784bb929001", async() => {
            }
            );
            // A new tag helper instance is created for this element, rather than reusing the one
            // from the first script.
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 5070, "~/js/AccountSummary/tableWithTree.js?", 5070, 37, true);
#nullable restore
#line 62 "/Views/AccountSummary/AbonentsTable.cshtml"
// Ticks is read again here, so this query can differ from the one on share.js if the clock
// advances between the two reads.
AddHtmlAttributeValue("", 5107, System.DateTime.Now.Ticks, 5107, 19, false);

#line default
#line hidden
#nullable disable
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // Runs the URL resolution tag helper for this second script, just as for the first.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                // As for the first script, an unmodified output gets the empty content so the end
                // tag is still written.
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            // Ends the last scope. Every Begin in this method is matched by an End before the
            // method returns.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
