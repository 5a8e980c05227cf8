/*
 * Renders the currency-rate dashboard widget: a title with an optional divider, followed by one of
 * two panels chosen by Model.IsSuccess. On success the message sits in a large, absolutely centred
 * heading whose CSS class depends on DisplayType. Otherwise an inline SVG circle-and-cross icon is
 * shown above the same message in a paragraph. The section is closed after whichever branch runs,
 * and the page contains no script.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
#nullable restore
#line 1 "/Views/_ViewImports.cshtml"
using Microsoft.AspNetCore.Identity;

#line default
#line hidden
#nullable disable
#nullable restore
#line 2 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 3 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 4 "/Views/_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 5 "/Views/_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 6 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Components;

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Reporting;

#line default
#line hidden
#nullable disable
#nullable restore
#line 5 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard;

#line default
#line hidden
#nullable disable
#nullable restore
#line 6 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Widgets;

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 8 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 9 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;

#line default
#line hidden
#nullable disable
    /// <summary>
    /// The SHA-256 checksums record the content of the currency-rate view and of the shared imports
    /// file.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"019cdf2bd5e03070340432830d96074d612d25b7f0219a1e55b604ac1b41d27f", @"/Views/Dashboard/Widgets/CurrencyRate.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Dashboard_Widgets_CurrencyRate : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CurrencyRate>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Nothing here is awaited, hence the suppressed warning 1998. The page is produced by
        /// ordered writes, so the Model.IsSuccess branch decides which block of markup sits between
        /// the title and the closing tag.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
#nullable restore
#line 11 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
WriteLiteral("\r\n<section>\r\n    <div class=\"form-group\" style=\"margin-top: -5px;\">\r\n        <h4 class=\"WidgetTitle\">");
#nullable restore
#line 13 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
                           // The title is HTML-encoded; null writes nothing and leaves an empty
                           // heading.
                           Write(Model.Title);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h4>\r\n    </div>\r\n\r\n");
#nullable restore
#line 16 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
     // The divider is written only when the title contains visible characters.
     if (!string.IsNullOrWhiteSpace(Model.Title))
    {

#line default
#line hidden
#nullable disable
            WriteLiteral("        <hr class=\"TitleDelimiter\" />\r\n");
#nullable restore
#line 19 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
    }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
#nullable restore
#line 21 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
     // Chooses between the centred value panel and the failure panel; Model.Message is shown in
     // both cases.
     if (Model.IsSuccess)
    {

#line default
#line hidden
#nullable disable
            WriteLiteral("        <center class=\"form-group\" style=\"margin-top: -5px; position: absolute; left: 50%; top: 45%; transform: translate(-50%, -50%); width: 100%;\">\r\n            <h1");
            // Opens a class attribute with a single computed part, as the count 1 indicates.
            BeginWriteAttribute("class", " class=\"", 514, "\"", 583, 1);
#nullable restore
#line 23 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
// DisplayType 0 selects WidgetMidText; any other value, such as 1 or 5, selects WidgetBigText.
WriteAttributeValue("", 522, (Model.DisplayType == 0 ? "WidgetMidText" : "WidgetBigText"), 522, 61, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral("> ");
#nullable restore
#line 23 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
                                                                                                                  // The message is HTML-encoded inside the heading;
                                                                                                                  // the spaces around it come from the literal text on
                                                                                                                  // each side.
                                                                                                                  Write(Model.Message);

#line default
#line hidden
#nullable disable
            WriteLiteral(" </h1>\r\n        </center>\r\n");
#nullable restore
#line 25 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
    }
    else
    {

#line default
#line hidden
#nullable disable
            // The failure panel is a verbatim string, where doubled quotes emit single quote
            // characters; the SVG draws a circle crossed by two diagonal lines, all with the same
            // stroke color.
            WriteLiteral(@"        <div class=""text-center WidgetText"">
            <svg class=""SvgSize"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 130.2 130.2"">
                <circle class=""path circle"" fill=""none"" stroke=""#D06079"" stroke-width=""6"" stroke-miterlimit=""10"" cx=""65.1"" cy=""65.1"" r=""62.1"" />
                <line class=""path line"" fill=""none"" stroke=""#D06079"" stroke-width=""6"" stroke-linecap=""round"" stroke-miterlimit=""10"" x1=""34.4"" y1=""37.9"" x2=""95.8"" y2=""92.3"" />
                <line class=""path line"" fill=""none"" stroke=""#D06079"" stroke-width=""6"" stroke-linecap=""round"" stroke-miterlimit=""10"" x1=""95.8"" y1=""38"" x2=""34.4"" y2=""92.2"" />
            </svg>
            <p>");
#nullable restore
#line 33 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
          // Shows the same message below the icon, HTML-encoded.
          Write(Model.Message);

#line default
#line hidden
#nullable disable
            WriteLiteral("</p>\r\n        </div>\r\n");
#nullable restore
#line 35 "/Views/Dashboard/Widgets/CurrencyRate.cshtml"
    }

#line default
#line hidden
#nullable disable
            // Closes the section after either branch, so the markup stays balanced.
            WriteLiteral("</section>");
        }
        #pragma warning restore 1998
        /// <summary>
        /// The framework fills these RazorInject properties on view activation, before ExecuteAsync
        /// runs.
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
        public IHtmlHelper<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CurrencyRate> Html { get; private set; }
    }
}
#pragma warning restore 1591
