#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System.Collections.Generic;
    #line 1 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"

    #line default
    #line hidden
    #line 2 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.LDAP;

    #line default
    #line hidden
    #line 3 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"

    #line default
    #line hidden
    #line 4 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Models;

    #line default
    #line hidden
    #line 5 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Helpers;

    #line default
    #line hidden
    #line 6 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;

    #line default
    #line hidden
    #line 7 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"
    using QuataRo.Tariscope.WebAdministration.Resources;

    #line default
    #line hidden
    #line 8 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/_ViewImports.cshtml"
    using Microsoft.AspNetCore.Mvc.Rendering;

    #line default
    #line hidden

    #line 1 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
    using QuataRo.Tariscope.WebAdministration.Managers;

    #line default
    #line hidden

#line default
#line hidden
#nullable restore
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"d6179771335386035b3fc7704f3a34564b81157e9da9fdda0bcae0114e86e9ef", @"/Views/CurrencyRates/CurrencyTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_CurrencyRates_CurrencyTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.WebAdministration.Models.CurrencyRateModel>>
    {
        #pragma warning disable 1998
        public override async global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-rates\" class=\"table tableSM table-bordered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th data-thname=\"ID\">");
#nullable restore
#line 10 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 10 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                                                      Write((QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir)));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Name\">");
#nullable restore
#line 11 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateTableName);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 11 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                                                                              Write((QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Name", ViewBag.SortColName, ViewBag.SortDir)));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Description\">");
#nullable restore
#line 12 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                         Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateTableDesc);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 12 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                                                                                     Write((QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Description", ViewBag.SortColName, ViewBag.SortDir)));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Code\">");
#nullable restore
#line 13 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                  Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateTableCode);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 13 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                                                                                 Write((QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Code", ViewBag.SortColName, ViewBag.SortDir)));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n                <th data-thname=\"Rate\">");
#nullable restore
#line 14 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                 Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.CurrencyRateTableCRate);

#line default
#line hidden
#nullable disable
            WriteLiteral(" ");
#nullable restore
#line 14 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                                                                                  Write((QuataRo.Tariscope.WebAdministration.Helpers.TariscopeSortHelper.AddSortMark(Html, "Rate", ViewBag.SortColName, ViewBag.SortDir)));

#line default
#line hidden
#nullable disable
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
#nullable restore
#line 17 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
             foreach (var item in Model)
            {

#line default
#line hidden
#nullable disable
            WriteLiteral("                <tr>\r\n                    <td data-name=\"ID\">");
#nullable restore
#line 19 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                   Write(item.ID);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n");
#nullable restore
#line 20 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                     if (item.IsMain)
                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                        <td data-name=\"Name\"><strong>");
#nullable restore
#line 22 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                Write(item.Name);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong></td>\r\n                        <td data-name=\"Description\"><strong>");
#nullable restore
#line 23 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                       Write(item.Description);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong></td>\r\n                        <td data-name=\"Code\"><strong>");
#nullable restore
#line 24 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                Write(item.Code);

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong></td>\r\n                        <td data-name=\"Rate\"><strong>");
#nullable restore
#line 25 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                Write(item.GetCurrentRate());

#line default
#line hidden
#nullable disable
            WriteLiteral("</strong></td>\r\n");
#nullable restore
#line 26 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                    }
                    else
                    {

#line default
#line hidden
#nullable disable
            WriteLiteral("                        <td data-name=\"Name\">");
#nullable restore
#line 29 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                         Write(item.Name);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        <td data-name=\"Description\">");
#nullable restore
#line 30 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                Write(item.Description);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        <td data-name=\"Code\">");
#nullable restore
#line 31 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                         Write(item.Code);

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n                        <td data-name=\"Rate\">");
#nullable restore
#line 32 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                         Write(item.GetCurrentRate());

#line default
#line hidden
#nullable disable
            WriteLiteral("</td>\r\n");
#nullable restore
#line 33 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                    }

#line default
#line hidden
#nullable disable
            WriteLiteral("                </tr>\r\n");
#nullable restore
#line 35 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
            }

#line default
#line hidden
#nullable disable
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
#nullable restore
#line 40 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
 if (Model.Count == 0)
{

#line default
#line hidden
#nullable disable
            WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
#nullable restore
#line 42 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
                                                    Write(QuataRo.Tariscope.WebAdministration.Resources.Resource.WellEmpty);

#line default
#line hidden
#nullable disable
            WriteLiteral("</div></div>\r\n");
#nullable restore
#line 43 "/Users/builder/Documents/Projekty/tariscope_core3/QuataRo.Tariscope.WebAdministration/Views/CurrencyRates/CurrencyTable.cshtml"
}

#line default
#line hidden
#nullable restore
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
        public global::Microsoft.AspNetCore.Mvc.Rendering.IHtmlHelper<List<QuataRo.Tariscope.WebAdministration.Models.CurrencyRateModel>> Html { get; private set; }
    }
}
#pragma warning restore 1591
