#pragma checksum "/Views/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml" "{ff1816ec-aa5e-4d10-87f7-6f4963833460}" "698858fa3550dc40a91be128e89d7fe060524f3a0995abf33f347e63214bca2b"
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
#nullable restore
#line 1 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 2 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 3 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Managers;

#line default
#line hidden
#nullable disable
#nullable restore
#line 4 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard;

#line default
#line hidden
#nullable disable
#nullable restore
#line 5 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdnimistration.CallBilling;

#line default
#line hidden
#nullable disable
#nullable restore
#line 6 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.LDAP;

#line default
#line hidden
#nullable disable
#nullable restore
#line 7 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.TariscopeViews;

#line default
#line hidden
#nullable disable
#nullable restore
#line 10 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.Common;

#line default
#line hidden
#nullable disable
#nullable restore
#line 11 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.Parser.Equipment;

#line default
#line hidden
#nullable disable
#nullable restore
#line 13 "/Views/_ViewImports.cshtml"
using QuataRo.FlowCollector.Configuration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 15 "/Views/_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 16 "/Views/_ViewImports.cshtml"
using QuataRo.Shared.NewsFeed;

#line default
#line hidden
#nullable disable
#nullable restore
#line 17 "/Views/_ViewImports.cshtml"

#line default
#line hidden
#nullable disable
#nullable restore
#line 18 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.Syncronization;

#line default
#line hidden
#nullable disable
#nullable restore
#line 19 "/Views/_ViewImports.cshtml"
using Microsoft.AspNetCore.Identity;

#line default
#line hidden
#nullable disable
#nullable restore
#line 20 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.License;

#line default
#line hidden
#nullable disable
#nullable restore
#line 21 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Settings;

#line default
#line hidden
#nullable disable
#nullable restore
#line 22 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Mailer;

#line default
#line hidden
#nullable disable
#nullable restore
#line 23 "/Views/_ViewImports.cshtml"
using QuataRo.Fraud.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 24 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.Resources;

#line default
#line hidden
#nullable disable
#nullable restore
#line 25 "/Views/_ViewImports.cshtml"
using QuataRo.Tariscope.WebAdministration.TCX.Integration;

#line default
#line hidden
#nullable disable
#nullable restore
#line 26 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;

#line default
#line hidden
#nullable disable
#nullable restore
#line 27 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;

#line default
#line hidden
#nullable disable
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"SHA256", @"698858fa3550dc40a91be128e89d7fe060524f3a0995abf33f347e63214bca2b", @"/Views/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"SHA256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_Dashboard_WidgetsConfigs_AnsweringStatisticsConfiguration : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<AnsweringStatisticsConfiguration>
    {
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperExecutionContext __tagHelperExecutionContext;
        #pragma warning disable 0169
        private string __tagHelperStringValueBuffer;
        #pragma warning restore 0169
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperScopeManager __backed__tagHelperScopeManager = null;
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
        private global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper;
        #line hidden
        private global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner __tagHelperRunner = new global::Microsoft.AspNetCore.Razor.Runtime.TagHelpers.TagHelperRunner();
        #pragma warning disable 1998
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n");
#nullable restore
#line 30 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
 using (Html.BeginForm("SaveConfiguration", "Dashboard", FormMethod.Post, new { id = "WidgetEditConfigurationFrom" }))
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <div class=\"row\">\r\n        <div class=\"col-md-6 form-group\">\r\n            <label for=\"ViewType\" class=\"control-label\">");
#nullable restore
#line 33 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                     Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Period);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n");
#nullable restore
#line 35 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
    
            var allPeriods = new List<SelectListItem>
            {
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.PersiodLastHour, Value="6" },
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.Persiod6Hours, Value="5" },
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.Persiod12Hours, Value="4" },
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewPeriodToday, Value="3" },
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewPeriodYesterday, Value="2" },
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewPeriodTWeek, Value="1" },
                new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.ViewPeriodLWeek, Value="0" }
            };
        

#line default
#line hidden
#nullable disable
            WriteLiteral("            ");
#nullable restore
#line 47 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
       Write(Html.DropDownListFor(model => model.Period,
                new SelectList(allPeriods,
                    "Value",
                    "Text"),
                 htmlAttributes: new { @class = "form-control" }
                ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n        </div>\r\n        <div class=\"col-md-6 form-group\">\r\n            <label for=\"ViewType\" class=\"control-label\">");
#nullable restore
#line 55 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                     Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.StatisticsFor);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n");
#nullable restore
#line 57 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
    
        var allStatisticsFor = new List<SelectListItem>
        {
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.Node, Value="0" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.Equipment, Value="1" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.Department, Value="2" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.Subscriber, Value="3" }
        };
    

#line default
#line hidden
#nullable disable
            WriteLiteral("            ");
#nullable restore
#line 66 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
Write(Html.DropDownList(
        "StatisticFor",
        new SelectList(allStatisticsFor,
            "Value",
            "Text"),
         htmlAttributes: new { @class = "form-control" }
        ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n        </div>\r\n\r\n        <div id=\"NodeSection\" class=\"col-md-12 form-group\">\r\n            <label>");
#nullable restore
#line 76 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
      Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NodeID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n            <p class=\"text-info\"><strong>");
#nullable restore
#line 77 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                             Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WhereFindID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong> ");
#nullable restore
#line 77 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.NodeIDFind);

#line default
#line hidden
#nullable disable
            WriteLiteral("</p>\r\n            ");
#nullable restore
#line 78 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
Write(Html.TextBoxFor(model => model.NodeID,
     new { @class = "form-control", type = "number", min = "0", step = "1", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.NodeIDPlaceholder }
    ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n        </div>\r\n\r\n        <div id=\"DeviceSection\" class=\"col-md-12 form-group\">\r\n            <label>");
#nullable restore
#line 84 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
      Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.EquipmentID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n            <p class=\"text-info\"><strong>");
#nullable restore
#line 85 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                             Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WhereFindID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong> ");
#nullable restore
#line 85 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.EquipmentIDFind);

#line default
#line hidden
#nullable disable
            WriteLiteral("</p>\r\n            ");
#nullable restore
#line 86 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
Write(Html.TextBoxFor(model => model.DeviceID,
     new { @class = "form-control", type = "number", min = "0", step = "1", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.EquipmentIDPlaceholder }
    ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n        </div>\r\n\r\n        <div id=\"DepartmentSection\">\r\n            <div class=\"col-md-12 form-group\">\r\n                <label>\r\n                    ");
#nullable restore
#line 94 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
       Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DepartmentID);

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    <div style=\"display: inline-block; margin-left: 15px; margin-top: -25px;\">\r\n                        <label for=\"IncludeSubDepartments\" class=\"control-label\"></label>\r\n                        <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                            ");
#nullable restore
#line 98 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
               Write(Html.CheckBoxFor(model => model.IncludeSubDepartments, new { @class="hidden"}));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                            <label class=\"switch\" for=\"IncludeSubDepartments\" style=\"margin-bottom: 0; \"></label>\r\n                            <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 100 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.IncludeSubdepartments);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n                        </div>\r\n                    </div>\r\n                </label>\r\n                <p class=\"text-info\"><strong>");
#nullable restore
#line 104 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WhereFindID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong> ");
#nullable restore
#line 104 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                                                         Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DepartmentIDFind);

#line default
#line hidden
#nullable disable
            WriteLiteral("</p>\r\n                ");
#nullable restore
#line 105 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
   Write(Html.TextBoxFor(model => model.DepartmentID,
            new { @class = "form-control", type = "number", min = "0", step = "1", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.DepartmentIDPlaceholder }
    ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n            </div>\r\n\r\n\r\n        </div>\r\n\r\n        <div id=\"SubscriberSection\" class=\"col-md-12 form-group\">\r\n            <label>");
#nullable restore
#line 115 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
      Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n            <p class=\"text-info\"><strong>");
#nullable restore
#line 116 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                             Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WhereFindID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong> ");
#nullable restore
#line 116 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                                                     Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberIDFind);

#line default
#line hidden
#nullable disable
            WriteLiteral("</p>\r\n            ");
#nullable restore
#line 117 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
Write(Html.TextBoxFor(model => model.AbonentID,
     new { @class = "form-control", type = "number", min = "0", step = "1", placeholder = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberIDPlaceholder }
    ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n        </div>\r\n\r\n        <div class=\"col-md-12 row\">\r\n            <div class=\"col-md-6 form-group\">\r\n                <label for=\"AllDirections\" class=\"control-label\"></label>\r\n                <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                    ");
#nullable restore
#line 126 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
       Write(Html.CheckBoxFor(model => model.AllDirections, new { @class="hidden"}));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    <label class=\"switch\" for=\"AllDirections\" style=\"margin-bottom: 0; margin-top: 5px;\"></label>\r\n                    <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 128 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                            Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.StatisticsInallDirections);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n                </div>\r\n            </div>\r\n\r\n            <div id=\"DirectionsSections\" class=\"col-md-6 form-group\">\r\n                <label for=\"Direction\" class=\"control-label\">");
#nullable restore
#line 133 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CallDirection);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n");
#nullable restore
#line 135 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
   
        var allDirections = new List<SelectListItem>
        {
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.CallDirectionIncoming, Value="2" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.CallDirectionOutgoing, Value="3" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.CallDirectionInternal, Value="1" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.CallDirectionTransit, Value="4" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.CallDirectionUnknown, Value="0" },
        };
    

#line default
#line hidden
#nullable disable
            WriteLiteral("                ");
#nullable restore
#line 145 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
Write(Html.DropDownListFor(model => model.Direction,
        new SelectList(allDirections,
            "Value",
            "Text"),
         htmlAttributes: new { @class = "form-control" }
        ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n            </div>\r\n\r\n            <div id=\"DirectionsSections\" class=\"col-md-12 form-group\">\r\n                <label for=\"Direction\" class=\"control-label\">");
#nullable restore
#line 155 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                             Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.DisplayMode);

#line default
#line hidden
#nullable disable
            WriteLiteral("</label>\r\n");
#nullable restore
#line 157 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
   
        var displayMode = new List<SelectListItem>
        {
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.PieСhart, Value="0" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.TextMode, Value="1" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.OnlyAnswered, Value="2" },
            new SelectListItem{ Text=QuataRo.Tariscope.WebAdministration.Resources.Resource.OnlyMissed, Value="3" },
        };
    

#line default
#line hidden
#nullable disable
            WriteLiteral("                ");
#nullable restore
#line 166 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
Write(Html.DropDownListFor(model => model.Mode,
        new SelectList(displayMode,
            "Value",
            "Text"),
         htmlAttributes: new { @class = "form-control" }
        ));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n            </div>\r\n\r\n            <div class=\"col-md-12\">\r\n                <label for=\"ZeroDurationIsNotAnswered\" class=\"control-label\"></label>\r\n                <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                    ");
#nullable restore
#line 177 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
   Write(Html.CheckBoxFor(model => model.ZeroDurationIsNotAnswered, new { @class="hidden"}));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    <label class=\"switch\" for=\"ZeroDurationIsNotAnswered\" style=\"margin-bottom: 0; margin-top: 5px;\"></label>\r\n                    <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 179 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                        Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ZeroDurationMissed);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n                </div>\r\n            </div>\r\n\r\n            <div class=\"col-md-12\">\r\n                <label for=\"IsPercentage\" class=\"control-label\"></label>\r\n                <div class=\"form-check\" style=\"margin-top: 5px;\">\r\n                    ");
#nullable restore
#line 186 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
   Write(Html.CheckBoxFor(model => model.IsPercentage, new { @class="hidden"}));

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n                    <label class=\"switch\" for=\"IsPercentage\" style=\"margin-bottom: 0; margin-top: 5px;\"></label>\r\n                    <span style=\"margin-left:5px; vertical-align: middle\">");
#nullable restore
#line 188 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                      Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ShowPercentage);

#line default
#line hidden
#nullable disable
            WriteLiteral("</span>\r\n                </div>\r\n            </div>\r\n        </div>\r\n        <div class=\"col-md-6 form-group\" hidden=\"hidden\">\r\n            <input type=\"text\" id=\"widgetID\" name=\"widgetID\"");
            BeginWriteAttribute("value", " value=", 9130, "", 9154, 1);
#nullable restore
#line 193 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
WriteAttributeValue("", 9137, ViewBag.WidgetID, 9137, 17, false);

#line default
#line hidden
#nullable disable
            EndWriteAttribute();
            WriteLiteral(">\r\n        </div>\r\n\r\n        <div class=\"col-md-12 text-right\" style=\"margin-top: 15px;\">\r\n            <div class=\"btn-group\">\r\n                <button type=\"button\" class=\"btn btn-success\" onclick=\"SendConfiguration(this)\" data-dismiss=\"modal\">");
#nullable restore
#line 198 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                                                                          Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Save);

#line default
#line hidden
#nullable disable
            WriteLiteral("</button>\r\n                <button type=\"button\" data-dismiss=\"modal\" class=\"btn btn-default\">");
#nullable restore
#line 199 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
                                                                        Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.Cancel);

#line default
#line hidden
#nullable disable
            WriteLiteral("</button>\r\n            </div>\r\n        </div>\r\n    </div>\r\n");
#nullable restore
#line 203 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
}

#line default
#line hidden
#nullable disable
            WriteLiteral("\r\n");
            __tagHelperExecutionContext = __tagHelperScopeManager.Begin("script", global::Microsoft.AspNetCore.Razor.TagHelpers.TagMode.StartTagAndEndTag, "698858fa3550dc40a91be128e89d7fe060524f3a0995abf33f347e63214bca2b28127", async() => {
            }
            );
            __Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper = CreateTagHelper<global::Microsoft.AspNetCore.Mvc.Razor.TagHelpers.UrlResolutionTagHelper>();
            __tagHelperExecutionContext.Add(__Microsoft_AspNetCore_Mvc_Razor_TagHelpers_UrlResolutionTagHelper);
            BeginAddHtmlAttributeValues(__tagHelperExecutionContext, "src", 2, global::Microsoft.AspNetCore.Razor.TagHelpers.HtmlAttributeValueStyle.DoubleQuotes);
            AddHtmlAttributeValue("", 9600, "~/js/Dashboard/Configurations/AnsweringStatisticsConfiguration.js?", 9600, 66, true);
#nullable restore
#line 205 "/Dashboard/WidgetsConfigs/AnsweringStatisticsConfiguration.cshtml"
AddHtmlAttributeValue("", 9666, DateTime.Now.Ticks, 9666, 19, false);

#line default
#line hidden
#nullable disable
            EndAddHtmlAttributeValues(__tagHelperExecutionContext);
            await __tagHelperRunner.RunAsync(__tagHelperExecutionContext);
            if (!__tagHelperExecutionContext.Output.IsContentModified)
            {
                await __tagHelperExecutionContext.SetOutputContentAsync();
            }
            Write(__tagHelperExecutionContext.Output);
            __tagHelperExecutionContext = __tagHelperScopeManager.End();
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
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<AnsweringStatisticsConfiguration> Html { get; private set; }
    }
}
#pragma warning restore 1591
