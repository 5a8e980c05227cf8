#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    #line hidden
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Linq;
    using global::System.Threading.Tasks;
    using global::Microsoft.AspNetCore.Mvc;
    using global::Microsoft.AspNetCore.Mvc.Rendering;
    using global::Microsoft.AspNetCore.Mvc.ViewFeatures;
    using global::QuataRo.Tariscope.WebAdministration.Resources;
#nullable restore
#line 1 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using System.Text.Encodings.Web;

#line default
#line hidden
#nullable disable
#nullable restore
#line 2 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.Extensions.Configuration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 3 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.AspNetCore.Identity;

#line default
#line hidden
#nullable disable
#nullable restore
#line 4 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 5 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 6 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 8 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.LDAP;

#line default
#line hidden
#nullable disable
#nullable restore
#line 9 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.Syncronization;

#line default
#line hidden
#nullable disable
#nullable restore
#line 10 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.AI.Engine;

#line default
#line hidden
#nullable disable
#nullable restore
#line 11 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdnimistration.CallBilling;

#line default
#line hidden
#nullable disable
#nullable restore
#line 12 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Managers;

#line default
#line hidden
#nullable disable
#nullable restore
#line 13 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard;

#line default
#line hidden
#nullable disable
#nullable restore
#line 14 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.Parser.Equipment;

#line default
#line hidden
#nullable disable
#nullable restore
#line 15 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.Parser.Equipment2;

#line default
#line hidden
#nullable disable
#nullable restore
#line 16 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.FlowCollector.Configuration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 17 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.Extensions.Identity.Core;

#line default
#line hidden
#nullable disable
#nullable restore
#line 18 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.License;

#line default
#line hidden
#nullable disable
#nullable restore
#line 19 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Fraud.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 20 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Shared.NewsFeed;

#line default
#line hidden
#nullable disable
#nullable restore
#line 21 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.TCX.Integration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 22 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.SureTax;

#line default
#line hidden
#nullable disable
#nullable restore
#line 23 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Mailer;

#line default
#line hidden
#nullable disable
#nullable restore
#line 24 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.Common;

#line default
#line hidden
#nullable disable
#nullable restore
#line 25 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 26 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 27 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.DataSource.Radius;

#line default
#line hidden
#nullable disable
#nullable restore
#line 28 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.DataSource.WebServicesOXO;

#line default
#line hidden
#nullable disable
#nullable restore
#line 29 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Settings;

#line default
#line hidden
#nullable disable
#nullable restore
#line 30 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.TariscopeViews;

#line default
#line hidden
#nullable disable
#nullable restore
#line 31 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Reporting.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 32 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.Data.SqlClient;

#line default
#line hidden
#nullable disable
#nullable restore
#line 33 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 34 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using System.Text.Encodings.Web;

#line default
#line hidden
#nullable disable
#nullable restore
#line 35 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using System.Collections.Generic;

#line default
#line hidden
#nullable disable
#nullable restore
#line 36 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.AspNetCore.Html;

#line default
#line hidden
#nullable disable
#nullable restore
#line 37 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\_ViewImports.cshtml"
using Microsoft.AspNetCore.Mvc;

#line default
#line hidden
#nullable disable
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"d637b9f4cc48d9c43b12e973d44b87ce7056ef3c9e89f56eac808057604f578c", @"/Views/TariscopeViews/GetGatewaysTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    #nullable restore
    internal sealed class Views_TariscopeViews_GetGatewaysTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<System.Collections.Generic.List<QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.RoutingModel>>
    #nullable disable
    {
        #pragma warning disable 1998
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-SDD\" class=\"table tableSM table-tariscope table-condensed\">\r\n        <thead>\r\n            <tr>\r\n                <th hidden>#</th>\r\n                <td style=\"font-weight: bold;\">");
#nullable restore
#line 9 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                        Write(Resource.Name);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n            <!--devices-->\r\n");
#nullable restore
#line 13 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
             foreach (var device in Model)
            {

#line default
#line hidden
#nullable disable
            WriteLiteral("                <tr data-name=\'SDDataNonSelect\'>\r\n                    <th hidden></th>\r\n                    <th colspan=\"2\">\r\n                        ");
#nullable restore
#line 17 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                   Write(device.DeviceName);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    </th>\r\n                </tr>\r\n");
            WriteLiteral("                <!--routes-->\r\n");
#nullable restore
#line 21 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                 foreach (var route in device.Routes)
                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                    <tr>\r\n                        <td data-name=\"SDDataHidden\" hidden>");
#nullable restore
#line 23 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                        Write(route.Template);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        <td data-name=\"SDDataDisplay\" style=\"padding-left: 15px !important;\">");
#nullable restore
#line 24 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                                                                                 Write(Resource.Route);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 24 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                                                                                                  Write(route.Route);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    </tr>\r\n");
            WriteLiteral("                    <!--trunks-->\r\n");
#nullable restore
#line 27 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                     foreach (var trunk in route.Trunks)
                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                        <tr>\r\n                            <td data-name=\"SDDataHidden\" hidden>");
#nullable restore
#line 29 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                            Write(trunk.Template);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                            <td data-name=\"SDDataDisplay\" style=\"padding-left: 30px !important;\">");
#nullable restore
#line 30 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                                                                                     Write(Resource.Trunk);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 30 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                                                                                                    Write(trunk.Trunk);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        </tr>\r\n");
#nullable restore
#line 32 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                    }
                }

#line default
#line hidden
#nullable disable
            WriteLiteral("                <!--gateways-->\r\n");
#nullable restore
#line 35 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                 foreach (var gateway in device.Gateways)
                {

#line default
#line hidden
#nullable disable
            WriteLiteral("                    <tr>\r\n                        <td data-name=\"SDDataHidden\" hidden>");
#nullable restore
#line 37 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                        Write(gateway.Template);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        <td data-name=\"SDDataDisplay\" style=\"padding-left: 15px !important;\">");
#nullable restore
#line 38 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                                                                                 Write(Resource.Gateway);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 38 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                                                                                                  Write(gateway.Gateway);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                    </tr>\r\n");
#nullable restore
#line 40 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                }
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 46 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
 if (Model.Count == 0)
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 48 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"
                                                   Write(Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 49 "C:\CodeBase\source-master\Plugins\WebAdministration\Views\TariscopeViews\GetGatewaysTable.cshtml"

}

#line default
#line hidden
#nullable disable
        }
        #pragma warning restore 1998
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.ViewFeatures.IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IJsonHelper Json { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<System.Collections.Generic.List<QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.RoutingModel>> Html { get; private set; }
    }
}
#pragma warning restore 1591
