/*
 * Renders the call-statistics dashboard widget as HTML plus an inline script that plots one or two
 * series with the Flotr charting library. ExecuteAsync writes the output strictly in document
 * order. It writes a title heading, then a divider when the title has text, then an empty chart
 * container, then script text with model values spliced between literal fragments. A tick-based id
 * is computed once at the start and written both into the container's id and into the script's
 * getElementById call, which is how the script finds its container. Legend labels are escaped
 * through JsString, while series data and ticks are emitted as the model supplies them.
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
#line 1 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard;

#line default
#line hidden
#nullable disable
#nullable restore
#line 2 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Widgets;

#line default
#line hidden
#nullable disable
#nullable restore
#line 3 "/Views/Dashboard/Widgets/CallStatistics.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 4 "/Views/Dashboard/Widgets/CallStatistics.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 5 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;

#line default
#line hidden
#nullable disable
    /// <summary>
    /// The SHA-256 checksums record the content of the widget view and the shared imports file that
    /// this class renders.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"7cc451ba9a11a0350988d5112397b79a9f5d8f5492a7351ef1801c9a790dcbc3", @"/Views/Dashboard/Widgets/CallStatistics.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Dashboard_Widgets_CallStatistics : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CallStatistics>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Runs synchronously despite the async signature: nothing is awaited, which is why warning
        /// 1998 is silenced around it. Each Write and WriteLiteral appends to the output in call
        /// order, so moving a call moves that text in the page.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
#nullable restore
#line 7 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
WriteLiteral("\r\n");

#line default
#line hidden
#nullable disable

#nullable restore
#line 8 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
      // Held in a local so that the container id and the script lookup receive identical text; for
      // example, a tick count of 12345 gives the element id graph_12345.
      var id = DateTime.Now.Ticks.ToString();

#line default
#line hidden
#nullable disable
#nullable restore
#line 9 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
WriteLiteral("\r\n<section style=\"\r\n    height: 100%;\r\n    display: -webkit-flex;\r\n    display: flex;\r\n    -webkit-flex-direction: column;\r\n    flex-direction: column;\">\r\n\r\n    <div class=\"form-group\" style=\"margin-top: -5px;\">\r\n        <h4 class=\"WidgetTitle\" style=\"margin-bottom: 0;\">");
#nullable restore
#line 20 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
                                                   // Write HTML-encodes the title; a null title writes
                                                   // nothing and leaves an empty heading.
                                                   Write(Model.Title);

#line default
#line hidden
#nullable disable
            WriteLiteral("</h4>\r\n    </div>\r\n\r\n");
#nullable restore
#line 23 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
     // The heading is always written, but the divider only appears when the title has visible
     // characters; a title of "   " gives an empty-looking heading with no hr.
     if (!string.IsNullOrWhiteSpace(Model.Title))
    {

#line default
#line hidden
#nullable disable
            WriteLiteral("        <hr class=\"TitleDelimiter\" />\r\n");
#nullable restore
#line 26 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
    }

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n    <div class=\"text-center\" style=\"flex-grow: 1; margin-top: 5px; padding-left: 5px; padding-bottom: 5px;\">\r\n        <div");
            // Opens an id attribute built from two value parts, matching the count 2: the literal
            // prefix "graph_" and the id value. The other numbers are positions in the view file,
            // not output.
            BeginWriteAttribute("id", " id=\"", 665, "\"", 679, 2);
            WriteAttributeValue("", 670, "graph_", 670, 6, true);
#nullable restore
#line 28 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
// The false flag marks the id as a runtime value rather than literal text, so it is HTML-encoded
// before being appended after "graph_".
WriteAttributeValue("", 676, id, 676, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // Closes the container markup and opens the script; drawing is deferred to
            // $(document).ready so that it runs only after the DOM is loaded.
            WriteLiteral(" style=\"width: 92%; height: 100%; margin-right: 0 !important;\"></div>\r\n    </div>\r\n\r\n</section>\r\n\r\n<script>\r\n    $(document).ready(() => {\r\n        let d1 = [");
#nullable restore
#line 35 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
            // FirstLine is written with HTML encoding between literal brackets, so its text
            // becomes the contents of the JavaScript array d1 and must already be valid
            // array-element syntax for Flotr.
            Write(Model.FirstLine);

#line default
#line hidden
#nullable disable
            WriteLiteral("];\r\n        let d2 = [");
#nullable restore
#line 36 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
            // d2 is written whether or not a second series exists; when HasSecondLine is false,
            // the data array built below never refers to it.
            Write(Model.SecondLine);

#line default
#line hidden
#nullable disable
            WriteLiteral("];\r\n\r\n        let color1 = \'");
#nullable restore
#line 38 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
                  // Both colors come from the configuration cast with as, and each is written
                  // inside single quotes to form a JavaScript string; through the colors option,
                  // color1 styles the first series and color2 the second.
                  Write((Model.Configuration as CallStatisticsConfiguration).FirstChartColor);

#line default
#line hidden
#nullable disable
            WriteLiteral("\';\r\n        let color2 = \'");
#nullable restore
#line 39 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
                  Write((Model.Configuration as CallStatisticsConfiguration).SecondChartColor);

#line default
#line hidden
#nullable disable
            WriteLiteral("\';\r\n\r\n        let data = ");
#nullable restore
#line 41 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
              // Builds the Flotr series array as raw text so that its braces and quotes are not
              // HTML-encoded; doubled braces in the interpolated string produce literal braces.
              // With HasSecondLine true it holds two series objects over d1 and d2, otherwise only
              // d1. Labels pass through JsString first, so a label of Calls yields label :
              // 'Calls'.
              Write(Html.Raw(Model.HasSecondLine ? $"[{{data : d1, points : {{ show : true }}, lines : {{ show : true }}, label : '{JsString(Model.FirstLineLabel)}'}},{{data: d2, points : {{ show : true }}, lines : {{ show : true }}, label : '{JsString(Model.SecondLineLabel)}'}}]" : $"[{{data : d1, points : {{ show : true }}, lines : {{ show : true }}, label : '{JsString(Model.FirstLineLabel)}'}}]"));

#line default
#line hidden
#nullable disable
            WriteLiteral(";\r\n\r\n        let tks = [");
#nullable restore
#line 43 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
              // Ticks is written unencoded into the tks array that becomes the x-axis ticks, so
              // its text reaches the script exactly as the model holds it.
              Write(Html.Raw(Model.Ticks));

#line default
#line hidden
#nullable disable
            WriteLiteral("];\r\n\r\n        let maxY = ");
#nullable restore
#line 45 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
              // Becomes maxY, the fixed upper bound of the y-axis passed to Flotr.
              Write(Model.RecommendedMaxY);

#line default
#line hidden
#nullable disable
            WriteLiteral(";\r\n\r\n        let showLegend = ");
#nullable restore
#line 47 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
                      // Mapped to the strings "true" and "false" because writing the C# bool
                      // directly would emit True or False, which JavaScript does not treat as
                      // boolean literals.
                      Write((Model.Configuration as CallStatisticsConfiguration).ShowLegend ? "true" : "false");

#line default
#line hidden
#nullable disable
            // Flotr options follow. The legend sits in the south-east corner and obeys showLegend.
            // The y-axis shows whole numbers capped at maxY. Hover tracking shows the point's y
            // value. Colors are matched to series by position.
            WriteLiteral(";\r\n\r\n        (function basic (container) {\r\n            graph = Flotr.draw(container, data, {\r\n                legend : {\r\n                   show: showLegend,\r\n                   position: \'se\',\r\n                   labelBoxBorderColor: \'#DDDDDD\',\r\n                   labelBoxWidth: 10,\r\n                   labelBoxHeight: 10,\r\n                   labelBoxMargin: 5,\r\n                   margin: 5,\r\n                   backgroundColor: \'#ffffff\',\r\n                   backgroundOpacity: 0.3\r\n                },\r\n                HtmlText: false,\r\n                xaxis: {\r\n                    minorTickFreq: 4,\r\n                    ticks: tks\r\n                },\r\n                yaxis: {\r\n                    tickDecimals: 0,\r\n                    max: maxY,\r\n                },\r\n                mouse: {\r\n                    track: true,\r\n                    trackFormatter: function (e){return e.y;},\r\n                    trackDecimals: 0,\r\n                    relative: true,\r\n                    position: \'n\',\r\n                    lineColor: \'#ffff00\',\r\n                    sensibility: 2,\r\n                    trackY: true,\r\n                    radius: 3,\r\n                    margin: 5,\r\n                    mouseTextColor: \'#ffffff\',\r\n                    mouseBGColor: \'#000000\',\r\n                    boxAlpha: \'0.8\',\r\n                    fillColor: null,\r\n                    fillOpacity: 0.8\r\n                 },\r\n                grid: {\r\n                    minorVerticalLines: true,\r\n                    outlineWidth: 0,\r\n                    outline : \'nsew\',\r\n                },\r\n                colors: [color1, color2]\r\n          });\r\n        })(document.getElementById(\"graph_");
#nullable restore
#line 97 "/Views/Dashboard/Widgets/CallStatistics.cshtml"
                                                                       // Completes getElementById with the same id written
                                                                       // into the container div, e.g. graph_12345, so the
                                                                       // immediately invoked function receives that element
                                                                       // as its container.
                                                                       Write(id);

#line default
#line hidden
#nullable disable
            WriteLiteral("\"));\r\n    });\r\n</script>");
        }
        #pragma warning restore 1998
        /// <summary>
        /// Properties marked RazorInject are assigned by the framework when the view is activated,
        /// before ExecuteAsync runs; Html supplies the Raw calls above.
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
        public IHtmlHelper<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CallStatistics> Html { get; private set; }
        private static string JsString(object value)
        {
            return global::System.Text.Encodings.Web.JavaScriptEncoder.Default.Encode(value?.ToString() ?? string.Empty);
        }
    }
}
#pragma warning restore 1591
