/*
 * Renders a table of views from a ViewsCollector model. The header cells come from localized
 * resource strings, and the body has sections for the LastViews, YourViews, StandartViews,
 * SharedViews and OtherViews collections, in that order. A section is written only when its
 * collection has items, and each section starts with a heading row whose icon carries an id and
 * data- attributes. Every item's markup comes from TariscopeViewHelper.CreateViewBody, called with
 * this page's Html helper. YourViews and each entry of OtherViews are split into named groups and
 * ungrouped items, and group headings are written hidden. After the table, an empty-state panel
 * may follow, and a script tag is always written, with its src resolved through the tag helper
 * runner.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Linq;

    ///<summary>
    ///ViewsTable
    ///</summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"368f21bf229ccd1c46c1a2bbf8faf79ed9f6ace1689953119dfb264f7c999c9c", @"/Views/TariscopeViews/ViewsTable.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_TariscopeViews_ViewsTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewsCollector>
    {
        #line hidden
        #pragma warning disable 0169
        private string __tagHelperStringValueBuffer;
        #pragma warning restore 0169
        /// <summary>
        /// Holds the context of the single tag helper element on this page, the script tag. It is
        /// set by __tagHelperScopeManager.Begin and replaced by End at the close of ExecuteAsync.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext = null;
        /// <summary>
        /// Runs the tag helpers that were added to the current execution context. It is created
        /// once per page instance.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
        /// <summary>
        /// Backing store for the lazily created scope manager. It stays null until
        /// __tagHelperScopeManager is first read.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        /// <summary>
        /// Built on first access and bound to this page's StartTagHelperWritingScope and
        /// EndTagHelperWritingScope. This lets tag helper child content be written into its own
        /// buffer instead of the page output.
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
        /// Instance attached to the script element so that the ~/ prefix in its src is resolved to
        /// an application-relative URL.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        /// <summary>
        /// These properties are filled in by the Razor page activator because of RazorInject. Of
        /// them, this page itself uses only Html, which it hands to CreateViewBody.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        /// <summary>
        /// Typed to ViewsCollector and passed as the first argument of every CreateViewBody call
        /// below, so the helper renders with this page's view context.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewsCollector> Html { get; private set; }
        #pragma warning disable 1998
        /// <summary>
        /// Writes the page strictly in document order. The only awaited work is running the script
        /// tag helper at the end.
        /// </summary>
        public override async System.Threading.Tasks.Task ExecuteAsync()
        {
            // Three hidden header cells come before the four visible ones. Section heading rows
            // below span colspan=4. The expandBtn style gives every expand icon a pointer cursor.
            WriteLiteral("\r\n<style>\r\n    .expandBtn {\r\n        cursor: pointer;\r\n    }\r\n\r\n    .header1 {\r\n        font-weight: 600 !important;\r\n    }\r\n\r\n    .header2 {\r\n        font-weight: 500 !important;\r\n        font-style: italic !important;\r\n    }\r\n</style>\r\n\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-views\" class=\"table table-bordered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th hidden>#</th>\r\n                <th hidden>#</th>\r\n                <th hidden>#</th>\r\n                <th>");
#nullable restore
#line 19 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               // Header text is taken from Resource properties. Write HTML-encodes the string
               // before output.
               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewName);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th>");
#nullable restore
#line 20 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewTypetitle);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th>");
#nullable restore
#line 21 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewOwner);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th>");
#nullable restore
#line 22 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewLastMidificationDate);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#nullable restore
#line 25 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
             // An empty LastViews writes nothing at all, not even its heading row.
             if (Model.LastViews.Count > 0)
            {

#line default
#line hidden
#nullable disable
            // The LastExpand icon heads this section. The header1 class makes the heading row
            // bold.
            WriteLiteral("                <tr>\r\n                    <th colspan=\"4\" class=\"header1\">\r\n                        <i id=\"LastExpand\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 28 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Last);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    </th>\r\n                </tr>\r\n");
#nullable restore
#line 31 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                 foreach (var tar in Model.LastViews)
                {
                    

#line default
#line hidden
#nullable disable
#nullable restore
#line 33 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               // Each item is written from CreateViewBody's result, with section label "Last", an
               // empty key and 2. StandartViews and SharedViews use the same empty key and 2, but
               // their own labels.
               Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Last", "", 2));

#line default
#line hidden
#nullable disable
#nullable restore
#line 33 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                            

                }
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n\r\n\r\n");
#nullable restore
#line 38 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
             // This check gates the whole YourViews section, both its groups and its ungrouped
             // items.
             if (Model.YourViews.Count > 0)
            {

#line default
#line hidden
#nullable disable
            // The icon carries data-username="current", the same value that the group headings
            // below carry in data-eusername.
            WriteLiteral("                <tr>\r\n                    <th colspan=\"4\" class=\"header1\">\r\n                        <i id=\"UserExpand\" data-username=\"current\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 41 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                       Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewsYours);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    </th>\r\n                </tr>\r\n");
            WriteLiteral("                <!--groups-->\r\n");
#nullable restore
#line 44 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                 // Groups is enumerated as key/value pairs. A group whose Value.Count is 0 writes
                 // neither a heading nor rows.
                 foreach (var group in Model.YourViews.Groups)
                {
                    if (group.Value.Count > 0)
                    {

#line default
#line hidden
#nullable disable
            // The group heading is written with the hidden attribute, so it starts out invisible.
            // Its data-eusername value "current" matches the UserExpand icon above.
            WriteLiteral("                        <tr>\r\n                            <th colspan=\"4\" class=\"header2\" hidden data-eusername=\"current\">\r\n                                &nbsp;&nbsp;&nbsp;&nbsp;<i id=\"GroupExpand\" data-username=\"current\" data-group=\"");
#nullable restore
#line 48 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                                      // group.Key is written twice: here into the
                                                                                                                                                      // data-group attribute and next as the visible
                                                                                                                                                      // label. Write encodes it both times.
                                                                                                                                                      Write(group.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 48 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                                                                               Write(group.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                            </th>\r\n                        </tr>\r\n");
#nullable restore
#line 50 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                         foreach (var tar in group.Value)
                        {
                            

#line default
#line hidden
#nullable disable
#nullable restore
#line 52 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                       // Grouped items pass the key "current_1" and 4, while the ungrouped items
                       // below pass "current" and 0.
                       Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Your", "current_1", 4));

#line default
#line hidden
#nullable disable
#nullable restore
#line 52 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                             

                        }
                    }
                }

#line default
#line hidden
#nullable disable
            // Ungrouped items come after all groups and have no heading row of their own.
            WriteLiteral("                <!--without group-->\r\n");
#nullable restore
#line 57 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                 foreach (var tar in Model.YourViews.WithoutGroups)
                {
                    

#line default
#line hidden
#nullable disable
#nullable restore
#line 59 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Your", "current", 0));

#line default
#line hidden
#nullable disable
#nullable restore
#line 59 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                         

                }
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 64 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
             // StandartViews writes its heading and rows only when Count > 0.
             if (Model.StandartViews.Count > 0)
            {

#line default
#line hidden
#nullable disable
            // Unlike the Last and Your headings, this row has no header1 class, so it keeps the
            // table's default header weight.
            WriteLiteral("                <tr>\r\n                    <th colspan=\"4\">\r\n                        <i id=\"StandartExpand\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 67 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                          Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewsStandart);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    </th>\r\n                </tr>\r\n");
#nullable restore
#line 70 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                 foreach (var tar in Model.StandartViews)
                {
                    

#line default
#line hidden
#nullable disable
#nullable restore
#line 72 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Standart", "", 2));

#line default
#line hidden
#nullable disable
#nullable restore
#line 72 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                               

                }
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 77 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
             // SharedViews follows the same pattern as StandartViews, with label "Shared".
             if (Model.SharedViews.Count > 0)
            {

#line default
#line hidden
#nullable disable
            WriteLiteral("                <tr>\r\n                    <th colspan=\"4\">\r\n                        <i id=\"SharedExpand\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 80 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                         Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewsShared);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    </th>\r\n                </tr>\r\n");
#nullable restore
#line 83 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                 foreach (var tar in Model.SharedViews)
                {
                    

#line default
#line hidden
#nullable disable
#nullable restore
#line 85 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
               Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Shared", "", 2));

#line default
#line hidden
#nullable disable
#nullable restore
#line 85 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                              

                }
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 90 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
             // Two checks guard this section. The outer one counts users. The inner one sums item
             // counts across all users, so users with only empty collections write nothing.
             // Example: Counts 0 and 3 give a sum of 3 and the heading is written, while Counts 0
             // and 0 give 0 and nothing is written.
             if (Model.OtherViews.Count > 0)
            {
                if (Model.OtherViews.Sum(x => x.Value.Count) > 0)
                {

#line default
#line hidden
#nullable disable
            // This heading has no bottom border, which joins it visually to the first user row
            // below.
            WriteLiteral("                <tr>\r\n                    <th colspan=\"4\" style=\"border-bottom: none;\">\r\n                        ");
#nullable restore
#line 94 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                   Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewsOther);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    </th>\r\n                </tr>\r\n");
#nullable restore
#line 97 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                     // start counts the user headings written so far, so only the first one
                     // written drops its top border. Example: users A (0 items), B (2) and C (1).
                     // A is skipped while start stays 0, so B gets border-top: none and start
                     // becomes 1, and C gets an empty style value.
                     var start = 0;
                    foreach (var user in Model.OtherViews)
                    {
                        if (user.Value.Count > 0)
                        {

#line default
#line hidden
#nullable disable
            WriteLiteral("                        <tr>\r\n                            <th colspan=\"4\"");
            // The style attribute is built from one conditional value, written by the next call.
            BeginWriteAttribute("style", " style=\"", 4352, "\"", 4396, 1);
#nullable restore
#line 101 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
// This value is "border-top: none;" only while start is still 0, which is the first non-empty
// user.
WriteAttributeValue("", 4360, start == 0 ? "border-top: none;" : "", 4360, 36, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // Each user's icon carries that user's key in data-username, and the user's group
            // headings carry the same key in data-eusername.
            WriteLiteral(">&nbsp;&nbsp;&nbsp;&nbsp;<i id=\"UserExpand\" data-username=\"");
#nullable restore
#line 101 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                             Write(user.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 101 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                                                                      Write(user.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                        </tr>\r\n");
#nullable restore
#line 103 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                             // start is incremented after the heading is written, so every later
                             // user heading gets the empty style value.
                             start++;

#line default
#line hidden
#nullable disable
            WriteLiteral("                        <!--user groups-->\r\n");
#nullable restore
#line 105 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                         // User groups are handled like YourViews groups: a group with no items is
                         // skipped entirely.
                         foreach (var group in user.Value.Groups)
                        {
                            if (group.Value.Count > 0)
                            {

#line default
#line hidden
#nullable disable
            // Hidden group heading rows record the owning user's key in data-eusername.
            WriteLiteral("                                <tr>\r\n                                    <th colspan=\"4\" class=\"header2\" hidden data-eusername=\"");
#nullable restore
#line 108 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                           Write(user.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\">\r\n                                        &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<i id=\"GroupExpand\" data-username=\"");
#nullable restore
#line 109 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                              // The group icon carries both the user key and the
                                                                                                                              // group key, in data-username and data-group.
                                                                                                                              Write(user.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" data-group=\"");
#nullable restore
#line 109 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                                          Write(group.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\" class=\"far fa-plus-square fa-lg expandBtn\"></i>&nbsp;");
#nullable restore
#line 109 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                                                                                     Write(group.Key);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                                    </th>\r\n                                </tr>\r\n");
#nullable restore
#line 111 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                 foreach (var tar in group.Value)
                                {
                                    

#line default
#line hidden
#nullable disable
#nullable restore
#line 113 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                               // Grouped items pass the key user.Key + "_1" and 10. For example,
                               // user key "u1" gives "u1_1".
                               Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Other", user.Key + "_1", 10));

#line default
#line hidden
#nullable disable
#nullable restore
#line 113 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                                                            

                                }
                            }
                        }

#line default
#line hidden
#nullable disable
            WriteLiteral("                        <!--without group-->\r\n");
#nullable restore
#line 118 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                         // This user's ungrouped items follow their groups, before the next user's
                         // heading.
                         foreach (var tar in user.Value.WithoutGroups)
                        {
                            

#line default
#line hidden
#nullable disable
#nullable restore
#line 120 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                       // Ungrouped items pass the plain user.Key and 4.
                       Write(QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.CreateViewBody(Html, tar, "Other", user.Key, 4));

#line default
#line hidden
#nullable disable
#nullable restore
#line 120 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                                                                                             

                        }
                        }
                    }
                }
            }

#line default
#line hidden
#nullable disable
            // The table is always closed, even when every section was skipped.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 129 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
 // LastViews is not part of this test. The panel can therefore appear below Last rows when the
 // Standart, Your, Shared and Other collections are all empty.
 if (Model.StandartViews.Count == 0 && Model.YourViews.Count == 0 && Model.SharedViews.Count == 0)
{
    // OtherViews is judged by its total item count, so users with no items still count as empty.
    if (Model.OtherViews.Sum(x => x.Value.Count) == 0)
    {

#line default
#line hidden
#nullable disable
            // The empty-state panel shows the WellEmpty resource text, centered.
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 132 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
                                                         Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 133 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
    }
}

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
            // Opens the script element as a tag helper scope. The child content lambda returns at
            // once because the script has no inline body.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "368f21bf229ccd1c46c1a2bbf8faf79ed9f6ace1689953119dfb264f7c999c9c26341", async() => {
                return;
            }
            );
            // The URL resolution helper is created and added to the context before RunAsync, so it
            // can rewrite src.
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // The src attribute is assembled from two values: the path literal and the tick count.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
#nullable restore
#line 137 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
// The ~/ prefix is what UrlResolutionTagHelper resolves against the application base path.
AddHtmlAttributeValue("", 6260, "~/js/TariscopeViews/viewsTable.js?", 6260, 34, true);

#line default
#line hidden
#nullable disable
#nullable restore
#line 137 "/home/builder/src/QuataRo.Tariscope.WebAdministration.Views/Views/TariscopeViews/ViewsTable.cshtml"
// DateTime.Now.Ticks gives a new query value on each render, so browsers do not reuse a cached
// copy of the script.
AddHtmlAttributeValue("", 6294, DateTime.Now.Ticks, 6294, 19, false);

#line default
#line hidden
#nullable disable
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // Runs the added tag helpers against the context.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            // If no helper set the content, SetOutputContentAsync fills it from the empty child
            // lambda.
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            // Writes the finished element into the page output.
            Write(__tagHelperExecutionContext.Output);
            // End closes the scope opened by Begin, and the two calls must stay paired. The
            // context it returns replaces __tagHelperExecutionContext.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
        }
    }
}
#pragma warning restore 1591
