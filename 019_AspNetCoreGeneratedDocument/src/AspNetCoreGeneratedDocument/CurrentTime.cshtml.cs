/*
 * Renders the clock widget. The server writes placeholder headings for the time, the date, or
 * both, and an inline script replaces that text in the browser on a timer. Three settings read
 * once from CurrentTimeConfiguration drive both halves. viewType chooses which headings exist and
 * which timer runs, showSeconds adds a seconds field, and timeFormat chooses 24-hour or 12-hour
 * output and whether a separate AM/PM span is written. Each element id ends with the same
 * tick-based suffix, which is written again into every jQuery selector so the script updates only
 * its own elements.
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
#line 5 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard;

#line default
#line hidden
#nullable disable
#nullable restore
#line 6 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Widgets;

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "/Views/Dashboard/Widgets/CurrentTime.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 8 "/Views/Dashboard/Widgets/CurrentTime.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 9 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;

#line default
#line hidden
#nullable disable
    /// <summary>
    /// The SHA-256 checksums record the content of the clock view and of the shared imports file.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"0074fa49463cbbf5a7cb1025c2d59f78d3313dd8e3db746c05c3dacd64641652", @"/Views/Dashboard/Widgets/CurrentTime.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Dashboard_Widgets_CurrentTime : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CurrentTime>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Nothing here is awaited, hence the suppressed warning 1998. The server-side switch and
        /// the script's switch both branch on viewType, so the headings written here must be the
        /// ones the chosen timer updates.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
#nullable restore
#line 11 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteLiteral("\r\n");

#line default
#line hidden
#nullable disable

#nullable restore
#line 12 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
      // The shared suffix for the time_, date_ and time_ap_ element ids; a tick count of 42 gives
      // time_42, date_42 and time_ap_42.
      string id = DateTime.Now.Ticks.ToString();

    // 0 shows the time, 1 the date, and 2 the date with the time below it; any other value falls
    // to the default branch in both switches and behaves like 0.
    int viewType = (Model.Configuration as CurrentTimeConfiguration).ViewType;
    // Stored as 1 or 0 so that the script can test second > 0 without parsing a C# True or False.
    int showSeconds = (Model.Configuration as CurrentTimeConfiguration).ShowSeconds ? 1 : 0;
    // The script uses 24-hour output when this is above 0 and 12-hour output otherwise; only
    // exactly 0 also gets the separate AM/PM span.
    int timeFormat = (Model.Configuration as CurrentTimeConfiguration).TimeFormat;

#line default
#line hidden
#nullable disable
#nullable restore
#line 18 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteLiteral("\r\n<section style=\"width: 100%; height: 100%\">\r\n    <div class=\"form-group\" style=\"margin-top: -5px; position: absolute; left: 50%; top: 45%; transform: translate(-50%, -50%);\">\r\n");
#nullable restore
#line 21 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
         // case 0 and default share one body, so unrecognised view types still render the time
         // layout.
         switch (viewType)
        {
            case 0:
            default:

#line default
#line hidden
#nullable disable
            WriteLiteral("                <h1");
            BeginWriteAttribute("id", " id=\"", 822, "\"", 835, 2);
            WriteAttributeValue("", 827, "time_", 827, 5, true);
#nullable restore
#line 24 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteAttributeValue("", 832, id, 832, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            // "--:--" is only a placeholder; the script overwrites it on its first timer tick.
            WriteLiteral(" class=\"WidgetBigText\"> --:-- </h1>\r\n");
#nullable restore
#line 25 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                // The AM/PM span is written only in this layout and only for timeFormat 0; Time12
                // fills it, while Time12Inline does not need it.
                if (timeFormat == 0)
                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                    <span class=\"WidgetCounter AM_PM WidgetText\"");
            BeginWriteAttribute("id", " id=\"", 987, "\"", 1003, 2);
            WriteAttributeValue("", 992, "time_ap_", 992, 8, true);
#nullable restore
#line 27 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteAttributeValue("", 1000, id, 1000, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral("></span>\r\n");
#nullable restore
#line 28 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                }

#line default
#line hidden
#nullable disable
#nullable restore
#line 29 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                break;

            // Date-only layout with a "--/--" placeholder, filled immediately by the script's case
            // 1.
            case 1:

#line default
#line hidden
#nullable disable
            WriteLiteral("                <h1");
            BeginWriteAttribute("id", " id=\"", 1097, "\"", 1110, 2);
            WriteAttributeValue("", 1102, "date_", 1102, 5, true);
#nullable restore
#line 32 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteAttributeValue("", 1107, id, 1107, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" class=\"WidgetBigText\"> --/-- </h1>\r\n");
#nullable restore
#line 33 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                break;

            // Writes the date heading and a smaller time heading under it; AM/PM is appended to
            // the time text here, so no separate span is written.
            case 2:

#line default
#line hidden
#nullable disable
            WriteLiteral("                <h1");
            BeginWriteAttribute("id", " id=\"", 1212, "\"", 1225, 2);
            WriteAttributeValue("", 1217, "date_", 1217, 5, true);
#nullable restore
#line 36 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteAttributeValue("", 1222, id, 1222, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" class=\"WidgetBigText\"> --/-- </h1>\r\n                <h1");
            BeginWriteAttribute("id", " id=\"", 1282, "\"", 1295, 2);
            WriteAttributeValue("", 1287, "time_", 1287, 5, true);
#nullable restore
#line 37 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
WriteAttributeValue("", 1292, id, 1292, 3, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(" class=\"WidgetTitle text-center\" style=\"margin-top: -5px;\"> --/--/---- </h1>\r\n");
#nullable restore
#line 38 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                break;
        }

#line default
#line hidden
#nullable disable
            // The script body sits in a bare { } block so that its let variables are block-scoped;
            // a second clock on the same page can declare type, second and format again without a
            // redeclaration error.
            WriteLiteral("    </div>\r\n</section>\r\n\r\n<script>\r\n    {\r\n        let type = \'");
#nullable restore
#line 42 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
               // Each setting is written inside quotes and multiplied by 1, turning '2' into the
               // number 2; without that, the switch's strict matching against case 2 would fail.
               Write(viewType);

#line default
#line hidden
#nullable disable
            WriteLiteral("\' * 1;\r\n        let second = \'");
#nullable restore
#line 43 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                 Write(showSeconds);

#line default
#line hidden
#nullable disable
            WriteLiteral("\' * 1;\r\n        let format = \'");
#nullable restore
#line 44 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                 Write(timeFormat);

#line default
#line hidden
#nullable disable
            // The time layout refreshes every 500 ms, so the shown second lags the clock by at
            // most half a second; the first text appears only after the first tick.
            WriteLiteral("\' * 1;\r\n\r\n        $(document).ready(() => {\r\n\r\n            switch (type) {\r\n                case 0:\r\n                default:\r\n                    setInterval(() => {\r\n                        if (format > 0) Time24();\r\n                        else  Time12();\r\n                    }, 500);\r\n\r\n                    break;\r\n                case 1:\r\n                    $(\'#date_");
#nullable restore
#line 57 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                       Write(id);

#line default
#line hidden
#nullable disable
            // The date is written at once and then rewritten every 1000 * 60 * 60 = 3,600,000 ms,
            // that is, hourly; toLocaleDateString formats it in the browser's locale.
            WriteLiteral("\').text(new Date().toLocaleDateString());\r\n\r\n                    setInterval(() => { $(\'#date_");
#nullable restore
#line 59 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                                       Write(id);

#line default
#line hidden
#nullable disable
            // The combined layout updates both the time and the date every 500 ms; when format is
            // not above 0 it uses Time12Inline, because this layout has no AM/PM span.
            WriteLiteral("\').text(new Date().toLocaleDateString()); }, 1000 * 60 * 60);\r\n                    break;\r\n                case 2:\r\n                    setInterval(() => {\r\n                        if (format > 0) Time24();\r\n                        else Time12Inline();\r\n\r\n                        $(\'#date_");
#nullable restore
#line 65 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                           Write(id);

#line default
#line hidden
#nullable disable
            // Time24 pads each field to two digits, so 9:05:07 becomes "09:05", or "09:05:07" when
            // second is 1.
            WriteLiteral("\').text(new Date().toLocaleDateString());\r\n                    }, 500);\r\n                    break;\r\n            }\r\n\r\n            function Time24() {\r\n                let date = new Date();\r\n                let hours = date.getHours() < 10 ? \"0\" + date.getHours() : date.getHours();\r\n                let minutes = date.getMinutes() < 10 ? \"0\" + date.getMinutes() : date.getMinutes();\r\n                let seconds = date.getSeconds() < 10 ? \"0\" + date.getSeconds() : date.getSeconds();\r\n\r\n                let str = hours + \':\' + minutes;\r\n                if (second > 0)\r\n                    str += \':\' + seconds;\r\n\r\n                $(\'#time_");
#nullable restore
#line 79 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                     Write(id);

#line default
#line hidden
#nullable disable
            // Time12 subtracts 12 only from hours above 12, so 15:04 becomes "03:04" with "PM",
            // and 12:30 stays "12:30" with "PM". The suffix goes into the separate time_ap_ span.
            WriteLiteral("\').text(str);\r\n            }\r\n\r\n            function Time12() {\r\n                var date = new Date();\r\n                var hours = date.getHours() > 12 ? date.getHours() - 12 : date.getHours();\r\n                var am_pm = date.getHours() >= 12 ? \"PM\" : \"AM\";\r\n                hours = hours < 10 ? \"0\" + hours : hours;\r\n                var minutes = date.getMinutes() < 10 ? \"0\" + date.getMinutes() : date.getMinutes();\r\n                var seconds = date.getSeconds() < 10 ? \"0\" + date.getSeconds() : date.getSeconds();\r\n\r\n                let str = hours + \':\' + minutes;\r\n                if (second > 0)\r\n                    str += \':\' + seconds;\r\n\r\n                $(\'#time_");
#nullable restore
#line 92 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                     Write(id);

#line default
#line hidden
#nullable disable
            WriteLiteral("\').text(str);\r\n                $(\'#time_ap_");
#nullable restore
#line 93 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                        Write(id);

#line default
#line hidden
#nullable disable
            // Time12Inline converts the time the same way but appends the suffix to the same
            // string; for example, 15:04:09 with seconds on becomes "03:04:09 PM".
            WriteLiteral("\').text(am_pm);\r\n            }\r\n\r\n            function Time12Inline() {\r\n                var date = new Date();\r\n                var hours = date.getHours() > 12 ? date.getHours() - 12 : date.getHours();\r\n                var am_pm = date.getHours() >= 12 ? \"PM\" : \"AM\";\r\n                hours = hours < 10 ? \"0\" + hours : hours;\r\n                var minutes = date.getMinutes() < 10 ? \"0\" + date.getMinutes() : date.getMinutes();\r\n                var seconds = date.getSeconds() < 10 ? \"0\" + date.getSeconds() : date.getSeconds();\r\n\r\n                let str = hours + \':\' + minutes;\r\n                if (second > 0)\r\n                    str += \':\' + seconds;\r\n\r\n                str += \' \' + am_pm;\r\n\r\n                $(\'#time_");
#nullable restore
#line 106 "/Views/Dashboard/Widgets/CurrentTime.cshtml"
                     Write(id);

#line default
#line hidden
#nullable disable
            WriteLiteral("\').text(str);\r\n            }\r\n        });\r\n    }\r\n</script>");
        }
        #pragma warning restore 1998
        /// <summary>
        /// The framework assigns these RazorInject properties when the view is activated, before
        /// ExecuteAsync runs.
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
        public IHtmlHelper<QuataRo.Tariscope.WebAdministration.Dashboard.Widgets.CurrentTime> Html { get; private set; }
    }
}
#pragma warning restore 1591
