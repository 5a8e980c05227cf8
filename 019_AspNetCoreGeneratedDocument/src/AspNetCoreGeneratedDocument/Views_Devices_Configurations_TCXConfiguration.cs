/*
 * Renders the settings dialog body for a TCXConfiguration model. The output has three parts in
 * order: a stylesheet link with a per-render query string, a form that posts to the
 * SaveConfiguration action of the Devices controller, and a script tag after the form. Inside the
 * form, the first tab holds a time-zone switch, a hidden set of number inputs built from
 * Model.Fields, and a scrollable list of 26 named field switches numbered 0 to 25. The second tab
 * holds the connection settings and the call-drop rules bound to model properties, and a row of
 * Save, import and Cancel buttons follows the tabs. The link and the script share one tag-helper
 * execution context field and one URL-helper field, so each element's Begin must be matched by its
 * End before the next element opens.
 */
#pragma checksum "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml" "{ff1816ec-aa5e-4d10-87f7-6f4963833460}" "a9d71930a3d4859df50afb09bcf4513585a63c7e82af8218e31832afa494ff9f"
namespace AspNetCoreGeneratedDocument {
    using System;
    using System.Threading.Tasks;
    using System.Text.Encodings.Web;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
    using QuataRo.Tariscope.WebAdministration.Models;
    
    #line 2 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using System.Resources;
    
    #line 3 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.WebAdministration;
    
    #line 4 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;
    
    #line 5 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 6 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 7 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 8 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 9 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 10 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 11 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;
    
    #line 12 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.WebAdministration.License;
    
    #line 13 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 14 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 15 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 16 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 17 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 18 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 19 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 20 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 21 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 22 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 23 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    
    #line 24 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.WebAdministration.Settings;
    
    #line 25 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.DataSource;
    
    #line 26 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
    using QuataRo.Tariscope.WebAdministration.Services;
    
    #line 1 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;
    
    #line 2 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.TariscopeViews;
    
    #line default
    #line hidden
    /// <summary>
    /// The recorded SHA-256 hashes tie this class to the page markup and to the shared imports
    /// file. The Razor hosting layer can compare them to tell whether either source no longer
    /// matches this class. Because the page is typed to TCXConfiguration, Model and the Html helper
    /// expose that type's properties.
    /// </summary>
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"a9d71930a3d4859df50afb09bcf4513585a63c7e82af8218e31832afa494ff9f", @"/Views/Devices/Configurations/TCXConfiguration.cshtml")]
    [Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Devices_Configurations_TCXConfiguration : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<global::QuataRo.Tariscope.Parser.TCXConfiguration>
    {
        /// <summary>
        /// Because the field is static, one instance is shared by every render. Its value is an
        /// HtmlString, so "stylesheet" is written as it is, with no HTML encoding. Only the link
        /// element uses it.
        /// </summary>
        private static readonly global::Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute __tagHelperAttribute_0 = new global::Microsoft.AspNetCore.Razor.TagHelpers.TagHelperAttribute("rel", new global::Microsoft.AspNetCore.Html.HtmlString("stylesheet"), global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
        /// <summary>
        /// Holds the context of the tag-helper element being rendered. The link and the script each
        /// set it from Begin and reset it from End. Keep each pair together: if an End is skipped
        /// or doubled, later calls act on the wrong element.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        /// <summary>
        /// Runs the helpers attached to an execution context. One runner serves both the link and
        /// the script.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
        private string __tagHelperStringValueBuffer;
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
        /// <summary>
        /// Created on first access and then reused for the rest of the render, so its stack of open
        /// element contexts survives from Begin to End. The StartTagHelperWritingScope and
        /// EndTagHelperWritingScope delegates let the manager capture an element's child content
        /// into a buffer instead of writing it straight to the response.
        /// </summary>
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __tagHelperScopeManager
        {
            get
            {
                // The null check makes creation lazy. A render that never opened a tag-helper
                // element would never allocate the manager.
                if (__backed__tagHelperScopeManager == null)
                {
                    __backed__tagHelperScopeManager = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager(StartTagHelperWritingScope, EndTagHelperWritingScope);
                }
                return __backed__tagHelperScopeManager;
            }
        }
        /// <summary>
        /// One field is reused for both elements. A new UrlResolutionTagHelper is created for the
        /// link and another for the script, each replacing the previous one here.
        /// </summary>
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        #pragma warning disable 1998
        public override async Task ExecuteAsync()
        {
WriteLiteral("\r\n");
            // Opens a self-closing link element. The empty async lambda means the element has no
            // child content. Begin pushes a new context onto the scope manager's stack and returns
            // it, and the field holds it until the matching End.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("link", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagOnly, "a9d71930a3d4859df50afb09bcf4513585a63c7e82af8218e31832afa494ff9f4585", async() => {
            }
            );
            // The URL-resolution helper rewrites an href that starts with "~/" into a path under
            // the application's base path. For an app hosted at /admin,
            // "~/css/TCXConfiguration.css?…" becomes "/admin/css/TCXConfiguration.css?…".
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // Adds rel="stylesheet" as a plain attribute on the element; the URL helper leaves it
            // alone.
            __tagHelperExecutionContext.AddHtmlAttribute(__tagHelperAttribute_0);
            // The href is assembled from two parts, a literal path and a runtime value. The count
            // of 2 must match the two AddHtmlAttributeValue calls that follow before
            // EndAddHtmlAttributeValues closes the attribute.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "href", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            // The final argument true marks literal text, which is written without encoding. The
            // numeric arguments are positions and lengths in the page source used for mapping;
            // they do not appear in the output.
            AddHtmlAttributeValue("", 56, "~/css/TCXConfiguration.css?", 56, 27, true);
#line 2 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
// DateTime.Now.Ticks counts 100-nanosecond intervals, so every render yields a new query string.
// Two renders one second apart differ by 10,000,000, and the browser sees a new URL each time
// instead of reusing a cached stylesheet. The argument false marks this part as an expression
// value.
AddHtmlAttributeValue("", 83, DateTime.Now.Ticks, 83, 19, false);

#line default
#line hidden
            // Closes the href. The combined value is placed on the execution context, where the
            // URL helper can read and rewrite it when it runs.
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // Runs the URL helper against the context. Any rewrite of the href is applied to the
            // output before anything is written.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            // If no helper has set content, the element's own child content is produced next. For
            // this link that is the empty lambda, so nothing is added.
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            // Writes the finished link, tag and attributes, to the page output.
            Write(__tagHelperExecutionContext.Output);
            // End pops the link's context and returns the one that encloses it. At this point no
            // element is open, so the field is left with no active context.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
            WriteLiteral("\r\n\r\n");
            // BeginForm writes an opening form tag with method post and an action that points at
            // SaveConfiguration on the Devices controller. The anonymous object adds
            // id="PBXEditConfigurationFrom". The using block writes the closing form tag when
            // disposed, so every input written inside the block belongs to the form and is sent
            // when it is submitted.
            using (Html.BeginForm("SaveConfiguration", "Devices", FormMethod.Post, new { id = "PBXEditConfigurationFrom" }))
            {
// Two Bootstrap tabs: the links with href #1 and #2 switch to the panes whose ids match, and the
// first tab starts as active.
WriteLiteral("    <div id=\"exTab\">\r\n        <ul class=\"nav nav-tabs\">\r\n            <li class=\"active\">\r\n                <a href=\"#1\" data-toggle=\"tab\">");
#line 33 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // Write HTML-encodes resource text, so a character such
                                           // as < in a translation appears as text, not markup.
                                           Write(Resource.AdvancedSettings);

#line default
#line hidden
WriteLiteral("</a>\r\n            </li>\r\n            <li>\r\n                <a href=\"#2\" data-toggle=\"tab\">");
#line 36 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           Write(Resource.ActiveCalls);

#line default
#line hidden
WriteLiteral("</a>\r\n            </li>\r\n        </ul>\r\n        <div class=\"tab-content\">\r\n            <div class=\"tab-pane active\" id=\"1\">\r\n                <!--TAB 1 (server)-->\r\n                <div class=\"row\">\r\n                    <div class=\"col-md-12 form-group\">\r\n                        <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                            ");
#line 43 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                       // CheckBoxFor needs a bool property and renders the box checked when
                       // CorrectTimeZone is true. It also emits a hidden input with the same name
                       // and the value false, so an unchecked box still posts false. When the box
                       // is checked, both true and false are posted, and model binding takes the
                       // first, true. The box itself is hidden by class; the label below, whose
                       // for matches the default id CorrectTimeZone, is the visible switch.
                       Write(Html.CheckBoxFor(model => model.CorrectTimeZone, new { @class = "hidden" }));

#line default
#line hidden
// Clicking the label toggles the hidden checkbox through its for attribute, which is how the
// switch changes the posted value.
WriteLiteral(@"
                            <label class=""switch"" for=""CorrectTimeZone"" style=""margin-bottom: 0;""></label>
                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 45 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.CorrectTimeZone);

#line default
#line hidden
// The container starts with display:none. The number inputs written into it are never shown, but
// they still take part in the form post.
WriteLiteral("</span>\r\n                        </div>\r\n                    </div>\r\n\r\n                    <div class=\"col-md-12 form-group\">\r\n                        <div id=\"tcxfieldsContainer\" style=\"display: none;\">\r\n");
#line 50 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                             // Writes one input for each entry of Model.Fields, in the list's
                             // order. An empty list leaves the container empty. A null list makes
                             // foreach throw NullReferenceException during rendering.
                             foreach (var item in Model.Fields)
                            {

#line default
#line hidden
// Each pass writes a self-closing number input whose id, value and name all carry the same number.
WriteLiteral("                                <input");
                // The id is built from three parts: "Fields[", the number, and "]". For an entry
                // whose int value is 4, the output is id="Fields[4]".
                BeginWriteAttribute("id", " id=\"", 1490, "\"", 1515, 3);
                WriteAttributeValue("", 1495, "Fields[", 1495, 7, true);
#line 52 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
// The cast to int writes the entry's numeric value. The argument false marks it as an expression,
// which is encoded when written.
WriteAttributeValue("", 1502, (int)item, 1502, 12, false);

#line default
#line hidden
                WriteAttributeValue("", 1514, "]", 1514, 1, true);
                EndWriteAttribute();
                WriteLiteral(" type=\"number\"");
                // The value attribute has one part, so an entry of 4 gives value="4", the same
                // number that appears in its id and name.
                BeginWriteAttribute("value", " value=\"", 1530, "\"", 1550, 1);
#line 52 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
WriteAttributeValue("", 1538, (int)item, 1538, 12, false);

#line default
#line hidden
                EndWriteAttribute();
                // The name uses the indexer form Fields[n], which MVC model binding reads as an
                // element of a collection called Fields. For an entry of 4, the pair posted is
                // Fields[4]=4.
                BeginWriteAttribute("name", " name=\"", 1551, "\"", 1578, 3);
                WriteAttributeValue("", 1558, "Fields[", 1558, 7, true);
#line 52 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
WriteAttributeValue("", 1565, (int)item, 1565, 12, false);

#line default
#line hidden
                WriteAttributeValue("", 1577, "]", 1577, 1, true);
                EndWriteAttribute();
                WriteLiteral(" />\r\n");
#line 53 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                            }

#line default
#line hidden
// Closes the hidden container before the visible switch list starts.
WriteLiteral(@"                        </div>
                        <label for=""MonitorActiveCalls"" class=""control-label"">");
#line 55 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                           Write(Resource.ConfiguringTheCdrFields);

#line default
#line hidden
// The panel is capped at 300 px high with overflow:auto, so the 26 switches scroll inside it
// instead of stretching the dialog.
WriteLiteral(@"</label>
                        <div class=""panel panel-default"">
                            <div id=""tcxSwitchfieldsContainer"" class=""panel-body"" style=""max-height: 300px; overflow: auto;"">
                                <div class=""form-check tcxField"">
                                    ");
#line 58 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // Html.CheckBox is given a plain name, not a model property. Its
                               // checked state is therefore looked up by that name in model state
                               // and view data, and with no entry it renders unchecked. The id is
                               // derived from the name, tcxfield_HistoryId, and the label's for
                               // attribute must equal it. The value passed in the attributes is
                               // the switch's position number: 0 here, rising by one down the list
                               // to 25.
                               Write(Html.CheckBox("tcxfield_HistoryId", new { @class = "hidden", value = "0" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_HistoryId"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">HistoryId</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 63 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // CallId is second in the list and carries 1. Every switch pairs a
                               // field name with its zero-based position.
                               Write(Html.CheckBox("tcxfield_CallId", new { @class = "hidden", value = "1" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_CallId"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">CallId</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 68 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // Duration carries 2. To keep each number equal to its switch's
                               // position, a switch inserted here would shift every later value up
                               // by one.
                               Write(Html.CheckBox("tcxfield_Duration", new { @class = "hidden", value = "2" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_Duration"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">Duration</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 73 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // TimeStart carries 3, the first of three time switches whose
                               // numbers run 3, 4, 5 in list order.
                               Write(Html.CheckBox("tcxfield_TimeStart", new { @class = "hidden", value = "3" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_TimeStart"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">TimeStart</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 78 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_TimeAnswered", new { @class = "hidden", value = "4" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_TimeAnswered"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">TimeAnswered</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 83 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_TimeEnd", new { @class = "hidden", value = "5" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_TimeEnd"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">TimeEnd</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 88 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // ReasonTerminated carries 6, one more than TimeEnd just above.
                               Write(Html.CheckBox("tcxfield_ReasonTerminated", new { @class = "hidden", value = "6" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_ReasonTerminated"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">ReasonTerminated</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 93 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_FromNo", new { @class = "hidden", value = "7" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FromNo"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FromNo</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 98 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // ToNo carries 8, following FromNo at 7.
                               Write(Html.CheckBox("tcxfield_ToNo", new { @class = "hidden", value = "8" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_ToNo"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">ToNo</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 103 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_FromDn", new { @class = "hidden", value = "9" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FromDn"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FromDn</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 108 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_ToDn", new { @class = "hidden", value = "10" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_ToDn"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">ToDn</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 113 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // DialNo carries 11. As with every switch here, the label text is a
                               // literal field name, not a resource string, so it is not
                               // translated.
                               Write(Html.CheckBox("tcxfield_DialNo", new { @class = "hidden", value = "11" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_DialNo"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">DialNo</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 118 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_ReasonChanged", new { @class = "hidden", value = "12" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_ReasonChanged"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">ReasonChanged</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 123 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_FinalNumber", new { @class = "hidden", value = "13" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FinalNumber"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FinalNumber</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 128 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_FinalDn", new { @class = "hidden", value = "14" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FinalDn"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FinalDn</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 133 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // BillCode carries 15, the first of four Bill switches numbered 15
                               // to 18.
                               Write(Html.CheckBox("tcxfield_BillCode", new { @class = "hidden", value = "15" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_BillCode"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">BillCode</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 138 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_BillRate", new { @class = "hidden", value = "16" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_BillRate"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">BillRate</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 143 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_BillCost", new { @class = "hidden", value = "17" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_BillCost"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">BillCost</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 148 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_BillName", new { @class = "hidden", value = "18" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_BillName"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">BillName</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 153 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // Chain carries 19 and sits between the Bill group and the Type
                               // group.
                               Write(Html.CheckBox("tcxfield_Chain", new { @class = "hidden", value = "19" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_Chain"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">Chain</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 158 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // FromType carries 20, the start of the three Type switches, 20 to
                               // 22.
                               Write(Html.CheckBox("tcxfield_FromType", new { @class = "hidden", value = "20" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FromType"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FromType</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 163 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_ToType", new { @class = "hidden", value = "21" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_ToType"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">ToType</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 168 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_FinalType", new { @class = "hidden", value = "22" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FinalType"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FinalType</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 173 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // FromDispName carries 23, the start of the three DispName switches
                               // that close the list.
                               Write(Html.CheckBox("tcxfield_FromDispName", new { @class = "hidden", value = "23" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FromDispName"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FromDispName</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 178 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               Write(Html.CheckBox("tcxfield_ToDispName", new { @class = "hidden", value = "24" }));

#line default
#line hidden
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_ToDispName"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">ToDispName</span>
                                </div>

                                <div class=""form-check tcxField"">
                                    ");
#line 183 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                               // FinalDispName carries 25, the highest number. The 26 switches
                               // therefore cover 0 to 25 with no gaps.
                               Write(Html.CheckBox("tcxfield_FinalDispName", new { @class = "hidden", value = "25" }));

#line default
#line hidden
// The last switch shares its .tcxField block with the up and down buttons. Both buttons are
// type="button", so clicking them does not submit the form. Their data-name values, MoveTop and
// MoveDown, label the two actions.
WriteLiteral(@"
                                    <label class=""switch"" for=""tcxfield_FinalDispName"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                    <span style=""margin-left:5px; vertical-align: middle"">FinalDispName</span>

                                    <div id=""btnsTopDown"" class=""btnsTopDown"">
                                        <button id=""btnMoveTcxFieldTop"" type=""button"" class=""btn btn-box-tool"" data-name=""MoveTop"">
                                            <i class=""fas fa-arrow-up fa-lg""></i>
                                        </button>
                                        <button id=""btnMoveTcxFieldDown"" type=""button"" class=""btn btn-box-tool"" data-name=""MoveDown"">
                                            <i class=""fas fa-arrow-down fa-lg""></i>
                                        </button>
                                    </div>
                                </div>
                            </div>
                        </div>");
// Ends the first pane and opens the second, with id 2. It is not active at load and shows only
// when its tab link is chosen.
WriteLiteral(@"
                    </div>
                </div>
            </div>
            <div class=""tab-pane"" id=""2"">
                <!--TAB 2 (PC)-->
                <div class=""row"">
                    <div class=""col-md-12 form-group"">
                        <div class=""form-check"" style=""margin-top: 5px;"">
                            ");
#line 275 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                       // Binds MonitorActiveCalls with the same hidden checkbox, hidden false
                       // input and label switch used for CorrectTimeZone.
                       Write(Html.CheckBoxFor(model => model.MonitorActiveCalls, new { @class = "hidden" }));

#line default
#line hidden
WriteLiteral(@"
                            <label class=""switch"" for=""MonitorActiveCalls"" style=""margin-bottom: 0;""></label>
                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 277 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.ActiveCalls);

#line default
#line hidden
// The section that follows starts with display:none, so its connection and rule fields are hidden
// at load. They remain inside the form, and their values are posted whether the section is shown
// or not.
WriteLiteral(@" v.16+</span>
                        </div>
                    </div>

                    <div id=""realtimeSettingsSection"" class=""col-md-12 form-group"" style=""margin-top: 15px; display: none;"">
                        <div class=""panel panel-default"">
                            <div class=""panel-body"">
                                <div class=""row"">
                                    <div class=""col-md-6 form-group"">
                                        <label>FQDN</label>
                                        ");
#line 286 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                   // TextBoxFor reads its value from model state when an entry
                                   // named FQDN exists, as after a post that failed validation,
                                   // and otherwise from the model. The name and id are both FQDN,
                                   // so the posted text binds back to that property.
                                   Write(Html.TextBoxFor(model => model.FQDN, new { @class = "form-control input-sm", placeholder = Resource.JobCurrencyEditURLPlaceholder, style = "margin-top: 15px;" }));

#line default
#line hidden
WriteLiteral(@"
                                    </div>

                                    <div class=""col-md-6 form-group"">
                                        <label>");
#line 289 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                          Write(Resource.EmailMessagesConfPort);

#line default
#line hidden
WriteLiteral("</label>\r\n                                        ");
#line 290 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                   // type="number" with step="1" makes the browser accept whole
                                   // numbers only. For example, 8080 passes its check, while
                                   // 8080.5 is flagged as an invalid step before submit.
                                   Write(Html.TextBoxFor(model => model.Port, new { @class = "form-control input-sm", placeholder = Resource.EmailMessagesConfPortPlaceholder, style = "margin-top: 15px;", type = "number", step = "1" }));

#line default
#line hidden
WriteLiteral(@"
                                    </div>

                                    <div class=""col-md-6 form-group"">
                                        <label>");
#line 293 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                          Write(Resource.SettingsLogin);

#line default
#line hidden
WriteLiteral("</label>\r\n                                        ");
#line 294 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                   // Username follows the same pattern as FQDN, with the value
                                   // taken from model state first and then from the model.
                                   Write(Html.TextBoxFor(model => model.Username, new { @class = "form-control input-sm", placeholder = Resource.SettingsLoginPlaceholder, style = "margin-top: 15px;" }));

#line default
#line hidden
WriteLiteral(@"
                                    </div>

                                    <div class=""col-md-6 form-group"">
                                        <label>");
#line 297 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                          Write(Resource.Password);

#line default
#line hidden
WriteLiteral("</label>\r\n                                        ");
#line 298 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                   // PasswordFor renders the input without the model's current
                                   // Password, so the stored password is not written into the
                                   // page. The box starts empty on every render.
                                   Write(Html.PasswordFor(model => model.Password, new { @class = "form-control input-sm", placeholder = Resource.JobUserPassPlaceholder, style = "margin-top: 15px;", type = "password" }));

#line default
#line hidden
WriteLiteral(@"
                                    </div>

                                    <div class=""col-md-12"">
                                        <p id=""testConnectionsuccess"" class=""text-success"" hidden><strong>");
#line 301 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                     // Both message paragraphs carry the hidden
                                                                                     // attribute, so neither is visible until something
                                                                                     // removes it.
                                                                                     Write(Resource.ADConnectionSuccess);

#line default
#line hidden
WriteLiteral("</strong></p>\r\n                                        <p id=\"testConnectionerror\" class=\"text-danger\" hidden><strong>");
#line 302 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                           Write(Resource.Error);

#line default
#line hidden
// The span with id tcxConnectionError sits inside the error paragraph and holds its detail text.
WriteLiteral(".</strong> <span id=\"tcxConnectionError\">error fdff</span></p>\r\n                                        <div class=\"text-right\">\r\n                                            <a id=\"btnTestConnection\" class=\"btn btn-info btn-xs\">");
#line 304 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                               // The test link has an id but no href, so on its own
                                                                                               // it neither navigates nor submits the form.
                                                                                               Write(Resource.TestTCXConnection);

#line default
#line hidden
WriteLiteral(@"</a>
                                        </div>
                                    </div>

                                    <hr />

                                    <div class=""col-md-6"">
                                        <label for=""DropBalanceLessThen"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 312 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Each drop rule below pairs a hidden bool checkbox, shown
                                       // as a switch, with an input for its threshold. The id is
                                       // set explicitly to the property name, which is also the id
                                       // the helper would derive, and the label's for must match
                                       // it for the switch to work.
                                       Write(Html.CheckBoxFor(model => model.DropBalanceLessThen, new { @class = "hidden", id = "DropBalanceLessThen" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""DropBalanceLessThen"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 314 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.RejectBalance);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                ");
#line 317 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // step="0.0001" lets the browser accept up to four
                                           // decimal places. For example, 12.3456 passes, while
                                           // 12.34567 is flagged as an invalid step.
                                           Write(Html.TextBoxFor(model => model.Balance, new { @class = "form-control input-sm", placeholder = Resource.BalancePlaceholder, style = "margin-top: 15px;", type = "number", step = "0.0001" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-6"">
                                        <label for=""DropBalanceLessThen"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 323 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Follows the same switch-and-threshold pattern for the
                                       // cost rule, with Cost in the box below it.
                                       Write(Html.CheckBoxFor(model => model.DropCostMoreThen, new { @class = "hidden", id = "DropCostMoreThen" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""DropCostMoreThen"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 325 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.RejectCost);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                ");
#line 328 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // Cost uses the same four-decimal step as Balance, so
                                           // 0.0001 is the smallest increment the browser accepts.
                                           Write(Html.TextBoxFor(model => model.Cost, new { @class = "form-control input-sm", placeholder = Resource.ViewCostPlaceholder, style = "margin-top: 15px;", type = "number", step = "0.0001" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-6"">
                                        <label for=""DropBalanceLessThen"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 334 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Follows the same pattern for the duration rule, bound to
                                       // DropDurationMoreThen.
                                       Write(Html.CheckBoxFor(model => model.DropDurationMoreThen, new { @class = "hidden", id = "DropDurationMoreThen" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""DropDurationMoreThen"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 336 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.RejectDuration);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                ");
#line 339 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // Duration accepts whole numbers only. For example, 300
                                           // passes and 300.5 is flagged.
                                           Write(Html.TextBoxFor(model => model.Duration, new { @class = "form-control input-sm", placeholder = Resource.DurationPlaceholder, style = "margin-top: 15px;", type = "number", step = "1" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-6"">
                                        <label for=""DropBalanceLessThen"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 345 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Follows the same pattern for the access-code rule, bound
                                       // to DropNoAccessCode.
                                       Write(Html.CheckBoxFor(model => model.DropNoAccessCode, new { @class = "hidden", id = "DropNoAccessCode" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""DropNoAccessCode"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 347 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.RejectAccessCode);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                ");
#line 350 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // AccessCodes is a plain text box with no number type,
                                           // so the browser accepts any text here.
                                           Write(Html.TextBoxFor(model => model.AccessCodes, new { @class = "form-control input-sm", placeholder = Resource.AccessCodePlaceholder, style = "margin-top: 15px;" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-6"">
                                        <label for=""DropBalanceLessThen"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 356 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Follows the same pattern for the directions rule. Its
                                       // label joins two resource strings.
                                       Write(Html.CheckBoxFor(model => model.DropDirections, new { @class = "hidden", id = "DropDirections" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""DropDirections"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 358 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.RejectDirections);

#line default
#line hidden
// The two resource texts are each encoded on their own and joined by a literal comma and space.
WriteLiteral(", ");
#line 358 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                         Write(Resource.SeveralDirections);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                ");
#line 361 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // Directions is a plain text box, so, as with
                                           // AccessCodes, no format is checked in the browser.
                                           Write(Html.TextBoxFor(model => model.Directions, new { @class = "form-control input-sm", placeholder = Resource.DirectionsPlaceholder, style = "margin-top: 15px;" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-6"">
                                        <label for=""ExportQueryInfo"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 367 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Sets up the switch for ExportQueryInfo. Its label joins
                                       // two resource strings with a single literal space.
                                       Write(Html.CheckBoxFor(model => model.ExportQueryInfo, new { @class = "hidden", id = "ExportQueryInfo" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""ExportQueryInfo"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 369 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.TCXExportCallQueueInfo);

#line default
#line hidden
WriteLiteral(" ");
#line 369 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                         Write(Resource.TCXExportCallQueueAdvice);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                ");
#line 372 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // ExportQueryInfoPeriod accepts whole numbers only,
                                           // with the same step of 1 as Port and Duration.
                                           Write(Html.TextBoxFor(model => model.ExportQueryInfoPeriod, new { @class = "form-control input-sm", placeholder = Resource.TCXExportCallQueuePeriod, style = "margin-top: 15px;", type = "number", step = "1" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-12"">
                                        <label for=""CorrectTransfresDirations"" class=""control-label""></label>
                                        <div class=""form-check"" style=""margin-top: 5px;"">
                                            ");
#line 378 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Binds the property under its name as it stands,
                                       // CorrectTransfresDirations. The explicit id and the
                                       // label's for must both use that exact spelling.
                                       Write(Html.CheckBoxFor(model => model.CorrectTransfresDirations, new { @class = "hidden", id = "CorrectTransfresDirations" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""CorrectTransfresDirations"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 380 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.CorrectTransfersDurations);

#line default
#line hidden
WriteLiteral(" (");
#line 380 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                           Write(Resource.CorrectTransfersDurationsAdvice);

#line default
#line hidden
WriteLiteral(@")</span>
                                        </div>
                                        <div class=""row"">
                                            <div class=""col-md-11 col-md-offset-1"">
                                                <p class=""text-info"" style=""margin-bottom: 0;""><strong>");
#line 383 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                    // A bold caution text, followed by a second resource
                                                                                                    // string, is printed above the RingTimeDelta box in
                                                                                                    // the same indented row.
                                                                                                    Write(Resource.CurrencyRateCaution);

#line default
#line hidden
WriteLiteral("</strong> ");
#line 383 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                                  Write(Resource.IncreasesSQLLoad);

#line default
#line hidden
WriteLiteral("</p>\r\n                                                ");
#line 384 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                           // RingTimeDelta accepts whole numbers only, with step
                                           // 1.
                                           Write(Html.TextBoxFor(model => model.RingTimeDelta, new { @class = "form-control input-sm", placeholder = Resource.AvgRingTimePlaceholder, style = "margin-top: 15px;", type = "number", step = "1" }));

#line default
#line hidden
WriteLiteral(@"
                                            </div>
                                        </div>
                                    </div>

                                    <div class=""col-md-12"">
                                        <label for=""AutoCreateAbonents3CX"" class=""control-label""></label>
                                        <div class=""form-check"">
                                            ");
#line 391 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       // Adds two switches with no threshold box. Their ids
                                       // default to the property names, AutoCreateAbonents3CX and
                                       // SyncAbonentData, which match their labels' for
                                       // attributes.
                                       Write(Html.CheckBoxFor(model => model.AutoCreateAbonents3CX, new { @class = "hidden" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""AutoCreateAbonents3CX"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 393 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.AutoCreateSubscribers);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                    </div>

                                    <div class=""col-md-12"">
                                        <label for=""SyncAbonentData"" class=""control-label""></label>
                                        <div class=""form-check"">
                                            ");
#line 399 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                       Write(Html.CheckBoxFor(model => model.SyncAbonentData, new { @class = "hidden" }));

#line default
#line hidden
WriteLiteral(@"
                                            <label class=""switch"" for=""SyncAbonentData"" style=""margin-bottom: 0; margin-top: 5px;""></label>
                                            <span style=""margin-left:5px; vertical-align: middle"">");
#line 401 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                            Write(Resource.UpdateSubscribers);

#line default
#line hidden
WriteLiteral(@"</span>
                                        </div>
                                    </div>
                                </div>
                            </div>
                        </div>
                    </div>

                </div>
            </div>
        </div>
    </div>
");
// The button row is still inside the form's using block, so it belongs to the form markup. All
// three buttons are type="button", so none of them submits the form by itself. Each carries
// data-dismiss="modal", which Bootstrap uses to close the modal that contains the button.
WriteLiteral(@"    <div class=""row"">
        <div class=""col-md-12 text-right"" style=""margin-top: 15px;"">
            <div class=""btn-group"">
                <button id=""btnSuccess3CX"" type=""button"" class=""btn btn-success"" data-dismiss=""modal"">");
#line 413 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                    Write(Resource.Save);

#line default
#line hidden
WriteLiteral(@"</button>
                <button id=""btnExport3CX"" type=""button"" class=""btn btn-info"" data-dismiss=""modal"">");
#line 414 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                                Write(Resource.ImportSubscribers);

#line default
#line hidden
WriteLiteral(@"</button>
                <button type=""button"" data-dismiss=""modal"" class=""btn btn-default"">");
#line 415 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
                                                                                 Write(Resource.Cancel);

#line default
#line hidden
// This is the last text written inside the using block. The brace after it disposes the form
// helper, which writes the closing form tag.
WriteLiteral("</button>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
}
// Written after the form has closed, so the script element below sits outside the form.
WriteLiteral("\r\n");
            // Opens the script element in start-and-end-tag mode with empty child content. It
            // renders as an empty script element that loads its code from src. Begin pushes a new
            // context, so the field now refers to the script, not the link.
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "a9d71930a3d4859df50afb09bcf4513585a63c7e82af8218e31832afa494ff9f65678", async() => {
            }
            );
            // A fresh URL helper replaces the one used for the link. It resolves the "~/" prefix
            // in src in the same way.
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            // The src attribute again has two parts, a literal path and the tick count, so the
            // count of 2 must match the calls before EndAddHtmlAttributeValues.
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 29627, "~/js/Devices/Configurations/TCXConfiguration.js?", 29627, 48, true);
#line 757 "C:\OneDrive\Разработки\TariscopeComplex\repo\WebAdministration.Views\Views\Devices\Configurations\TCXConfiguration.cshtml"
// As with the stylesheet, a new tick value on each render gives the script a new URL, so the
// browser fetches it again instead of using a cached copy.
AddHtmlAttributeValue("", 29675, DateTime.Now.Ticks, 29675, 19, false);

#line default
#line hidden
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            // Runs the URL helper, which rewrites the src on the output before anything is
            // written.
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            // No helper sets content here, so the empty child content is produced, leaving the
            // script element empty.
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            // Writes the script's start tag, resolved src and end tag to the page output.
            Write(__tagHelperExecutionContext.Output);
            // End pops the script's context, matching the Begin above, so no element context is
            // left open when the method returns.
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
        }
        #pragma warning restore 1998
        /// <summary>
        /// This property and the others marked with RazorInject are set by the Razor view activator
        /// when the page is activated, before ExecuteAsync runs. The private setters keep other
        /// code from replacing them.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// Html is the helper every form field above goes through. Because it is typed to
        /// TCXConfiguration, lambdas such as model =&gt; model.Port name real properties, which the
        /// C# type system checks.
        /// </summary>
        [Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<global::QuataRo.Tariscope.Parser.TCXConfiguration> Html { get; private set; }
    }
}
#pragma warning restore 1591
