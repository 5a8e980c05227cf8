/*
 * Renders the model's DamagedDay records as an HTML table. The five visible columns are year,
 * month, day, equipment and description, followed by a hidden PBX column. Each header shows a
 * localized Resource string plus a sort mark from TariscopeSortHelper, which is driven by
 * ViewBag.SortColName and ViewBag.SortDir. Each row turns its PBXID into an equipment name through
 * the ViewBag.PBXs dictionary. When the list is empty, a message well is written after the table.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text.Encodings.Web;
    using System.Threading.Tasks;
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using QuataRo.Tariscope.WebAdministration.Helpers;
    using QuataRo.Tariscope.WebAdministration.Resources;
    using QuataRo.Tariscope.DAL;

    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"ecbf56f0f1dfcf1b27ec376ad1cd73870aee9fab03f8639cb42be029ff82fcc8", @"/Views/DamagedDays/DamagedDaysTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_DamagedDays_DamagedDaysTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.DAL.DamagedDay>>
    {
        #pragma warning disable 1998
        /// <summary>
        /// Writes the page strictly top to bottom with no awaits: table head, one row per record,
        /// closing tags, then the optional empty-list message.
        /// </summary>
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-ddays\" class=\"table tableSM table-bordered table-tariscope\">\r\n        <thead class=\"stickyHead\">\r\n            <tr>\r\n                <th data-thname=\"Year\">");
                                 Write(Resource.Year);

            WriteLiteral(" ");
            // The column key passed here matches the header's data-thname value, so the helper can
            // mark the header of the column currently sorted on.
            Write(TariscopeSortHelper.AddSortMark(Html, "Year", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Month\">");
                                  Write(Resource.Month);

            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Month", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Day\">");
                                Write(Resource.Day2);

            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Day", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Equipment\">");
                                       Write(Resource.Equipment);

            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Equipment", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Description\">");
                                          Write(Resource.Description);

            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Description", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th hidden>#</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
             // Iterates the model in its given order, so any sorting must already have been
             // applied to the list before rendering.
             foreach (var item in Model)
            {
                WriteLiteral("                <tr>\r\n                    <td data-name=\"Year\">");
                                     Write(item.Year);

                WriteLiteral("</td>\r\n                    <td data-name=\"Month\">");
                                      Write(item.Month);

                WriteLiteral("</td>\r\n                    <td data-name=\"Day\">");
                                    Write(item.Day);

                WriteLiteral("</td>\r\n                    <td data-name=\"Equipment\">");
                                           // PBXID must have a value, because .Value is read
                                           // directly. With PBXs {3:"Main"}, a PBXID of 3 shows
                                           // "Main", while -1 or an unlisted 7 show "-".
                                           // ViewBag.PBXs must be a Dictionary<int, string>
                                           // whenever a row's PBXID is not -1.
                                           Write(item.PBXID.Value == -1 ? "-" : (ViewBag.PBXs as Dictionary<int, string>).ContainsKey(item.PBXID.Value) ? ViewBag.PBXs[item.PBXID.Value] : "-");

                WriteLiteral("</td>\r\n                    <td data-name=\"Description\">");
                                              Write(item.Description);

                WriteLiteral("</td>\r\n                    <td data-name=\"PBX\" hidden>");
                                         // Keeps the raw PBXID, including -1, in a hidden cell
                                         // next to the displayed name.
                                         Write(item.PBXID.Value);

                WriteLiteral("</td>\r\n                </tr>\r\n");
            }

            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
 // For an empty list the table still renders its header row and an empty tbody, and this well is
 // added below it.
 if (Model.Count() == 0)
{

    WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
                                                    Write(Resource.WellEmpty);

    WriteLiteral("</div></div>\r\n");
}

        }
        #pragma warning restore 1998
        /// <summary>
        /// Set through injection before rendering. Html is the helper passed to
        /// TariscopeSortHelper.AddSortMark for the header sort marks.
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
        public IHtmlHelper<List<QuataRo.Tariscope.DAL.DamagedDay>> Html { get; private set; }
    }
}
#pragma warning restore 1591
