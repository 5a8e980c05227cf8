/*
 * Renders the extended call-statistics widget for the CallStatisticsPlus model, reading its colors
 * and legend switch from CallStatisticsPlusConfiguration. ExecuteAsync writes markup and script in
 * a single ordered pass. It writes a title, then an optional divider, then an empty chart
 * container, then a script that builds one or two Flotr series and draws them when the document is
 * ready. One tick-derived id links the container to the script's lookup. Labels are escaped by
 * JsString before being placed inside quoted JavaScript strings; the other model values are
 * written into the script as literals.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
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
#line 1 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard;

#line default
#line hidden
#nullable disable
#nullable restore
#line 2 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Widgets;

#line default
#line hidden
#nullable disable
#nullable restore
#line 3 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 4 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 5 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;

#line default
#line hidden
#nullable disable
    /// <summary>
    /// The SHA-256 checksums record the content of this widget's view and of the shared imports
    /// file.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"46a96d6ff99c5c26c94c5a0a8f3d3200325a633270d9bc5d3c881c7d0dc77c9e", @"/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Dashboard_Widgets_CallStatisticsPlus : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CallStatisticsPlus>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Nothing here is awaited, hence the suppressed warning 1998. The output is built purely
        /// by successive writes, so the order of calls is the order of the page text.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
#nullable restore
#line 7 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
WriteLiteral("\r\n");

#line default
#line hidden
#nullable disable

#nullable restore
#line 8 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
      // Computed once so that the div id and the getElementById argument match; a tick count of
      // 777 would give graph_777 in both places.
      var id = DateTime.Now.Ticks.ToString();

#line default
#line hidden
#nullable disable
#nullable restore
#line 9 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
WriteLiteral("\r\n<section style=\"\r\n    height: 100%;\r\n    display: -webkit-flex;\r\n    display: flex;\r\n    -webkit-flex-direction: column;\r\n    flex-direction: column;\">\r\n\r\n    <div class=\"form-group\" style=\"margin-top: -5px;\">\r\n        <h4 class=\"WidgetTitle\" style=\"margin-bottom: 0;\">");
#nullable restore
#line 20 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
                                                   // The title is HTML-encoded; a null title leaves the
                                                   // h4 empty.
                                                   Write(Model.Title);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h4>\r\n    </div>\r\n\r\n");
#nullable restore
#line 23 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
     // A divider follows only a title with non-whitespace text; an empty or blank title produces
     // no hr.
     if (!string.IsNullOrWhiteSpace(Model.Title))
    {

#line default
#line hidden
#nullable disable
            WriteLiteral("        <hr class=\"TitleDelimiter\" />\r\n");
#nullable restore
#line 26 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
    }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n    <div class=\"text-center\" style=\"flex-grow: 1; margin-top: 5px; padding-left: 5px; padding-bottom: 5px;\">\r\n        <div");
            // The id attribute has two parts, as the count 2 says: the fixed "graph_" prefix and
            // the id value written next. EndWriteAttribute closes the attribute after both parts.
            BeginWriteAttribute("id", " id=\"", 669, "\"", 683, 2);
            WriteAttributeValue("", 674, "graph_", 674, 6, true);
#nullable restore
#line 28 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
// Flagged as non-literal, so the id value is HTML-encoded when appended.
WriteAttributeValue("", 680, id, 680, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // Ends the chart markup; the script body runs inside $(document).ready, after the DOM
            // has loaded.
            WriteLiteral(" style=\"width: 92%; height: 100%; margin-right: 0 !important;\"></div>\r\n    </div>\r\n\r\n</section>\r\n\r\n<script>\r\n    $(document).ready(() => {\r\n        let d1 = [");
#nullable restore
#line 35 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
            // The text of FirstLine is HTML-encoded and placed between brackets, forming the d1
            // array; it has to be valid JavaScript array content for the chart to parse.
            Write(Model.FirstLine);

#line default
#line hidden
#nullable disable
            WriteLiteral("];\r\n        let d2 = [");
#nullable restore
#line 36 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
            // SecondLine always fills d2, even when HasSecondLine is false and the data array
            // leaves d2 out.
            Write(Model.SecondLine);

#line default
#line hidden
#nullable disable
            WriteLiteral("];\r\n\r\n        let color1 = \'");
#nullable restore
#line 38 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
                  // The configuration is cast with as to CallStatisticsPlusConfiguration; its
                  // colors become quoted JavaScript strings, and the colors option applies them to
                  // the series by position.
                  Write((Model.Configuration as CallStatisticsPlusConfiguration).FirstChartColor);

#line default
#line hidden
#nullable disable
            WriteLiteral("\';\r\n        let color2 = \'");
#nullable restore
#line 39 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
                  Write((Model.Configuration as CallStatisticsPlusConfiguration).SecondChartColor);

#line default
#line hidden
#nullable disable
            WriteLiteral("\';\r\n\r\n        let data = ");
#nullable restore
#line 41 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
              // Series definitions are written through Html.Raw so the JavaScript object syntax
              // survives; escaped braces produce literal { and }. HasSecondLine chooses two
              // series, over d1 and d2, or one series over d1 only. Each label is escaped by
              // JsString, so a label of Out yields label : 'Out'.
              Write(Html.Raw(Model.HasSecondLine ? $"[{{data : d1, points : {{ show : true }}, lines : {{ show : true }}, label : '{JsString(Model.FirstLineLabel)}'}},{{data: d2, points : {{ show : true }}, lines : {{ show : true }}, label : '{JsString(Model.SecondLineLabel)}'}}]" : $"[{{data : d1, points : {{ show : true }}, lines : {{ show : true }}, label : '{JsString(Model.FirstLineLabel)}'}}]"));

#line default
#line hidden
#nullable disable
            WriteLiteral(";\r\n\r\n        let tks = [");
#nullable restore
#line 43 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
              // Ticks goes in unencoded as the contents of the tks array used for the x-axis tick
              // list.
              Write(Html.Raw(Model.Ticks));

#line default
#line hidden
#nullable disable
            WriteLiteral("];\r\n\r\n        let maxY = ");
#nullable restore
#line 45 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
              // Sets maxY, which caps the y-axis in the Flotr options.
              Write(Model.RecommendedMaxY);

#line default
#line hidden
#nullable disable
            WriteLiteral(";\r\n\r\n        let showLegend = ");
#nullable restore
#line 47 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
                      // Converted to lowercase "true" or "false" because a C# bool writes as True
                      // or False, which would not parse as a JavaScript boolean.
                      Write((Model.Configuration as CallStatisticsPlusConfiguration).ShowLegend ? "true" : "false");

#line default
#line hidden
#nullable disable
            // Flotr draws into the container with a south-east legend controlled by showLegend,
            // integer y ticks up to maxY, and hover tracking that shows the y value. The colors
            // array is paired with the series in order.
            WriteLiteral(";\r\n\r\n        (function basic (container) {\r\n            graph = Flotr.draw(container, data, {\r\n                legend : {\r\n                   show: showLegend,\r\n                   position: \'se\',\r\n                   labelBoxBorderColor: \'#DDDDDD\',\r\n                   labelBoxWidth: 10,\r\n                   labelBoxHeight: 10,\r\n                   labelBoxMargin: 5,\r\n                   margin: 5,\r\n                   backgroundColor: \'#ffffff\',\r\n                   backgroundOpacity: 0.3\r\n                },\r\n                HtmlText: false,\r\n                xaxis: {\r\n                    minorTickFreq: 4,\r\n                    ticks: tks\r\n                },\r\n                yaxis: {\r\n                    tickDecimals: 0,\r\n                    max: maxY,\r\n                },\r\n                mouse: {\r\n                    track: true,\r\n                    trackFormatter: function (e){return e.y;},\r\n                    trackDecimals: 0,\r\n                    relative: true,\r\n                    position: \'n\',\r\n                    lineColor: \'#ffff00\',\r\n                    sensibility: 2,\r\n                    trackY: true,\r\n                    radius: 3,\r\n                    margin: 5,\r\n                    mouseTextColor: \'#ffffff\',\r\n                    mouseBGColor: \'#000000\',\r\n                    boxAlpha: \'0.8\',\r\n                    fillColor: null,\r\n                    fillOpacity: 0.8\r\n                 },\r\n                grid: {\r\n                    minorVerticalLines: true,\r\n                    outlineWidth: 0,\r\n                    outline : \'nsew\',\r\n                },\r\n                colors: [color1, color2]\r\n          });\r\n        })(document.getElementById(\"graph_");
#nullable restore
#line 97 "/Views/Dashboard/Widgets/CallStatisticsPlus.cshtml"
                                                                       // The same id closes the getElementById call, e.g.
                                                                       // graph_777, so the chart is drawn into the div
                                                                       // written earlier.
                                                                       Write(id);

#line default
#line hidden
#nullable disable
            WriteLiteral("\"));\r\n    });\r\n</script>");
        }
        #pragma warning restore 1998
        /// <summary>
        /// The framework assigns these RazorInject properties on activation, before ExecuteAsync
        /// runs; Html provides the Raw calls above.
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
        public IHtmlHelper<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CallStatisticsPlus> Html { get; private set; }
        private static string JsString(object value)
        {
            return global::System.Text.Encodings.Web.JavaScriptEncoder.Default.Encode(value?.ToString() ?? string.Empty);
        }
    }
}
#pragma warning restore 1591
