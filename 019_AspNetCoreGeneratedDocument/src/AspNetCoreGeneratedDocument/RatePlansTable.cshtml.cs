/*
 * Renders a list of rate plans as an HTML table with six columns: ID, name, description, included
 * services, subscriber count and attribute. ExecuteAsync writes the header row, then one body row
 * per model item, then a notice when the list is empty. Each column's visibility comes from
 * ViewBag.columnArray, passed through CustomerServicesManager.BoolToHidden. The same index, 0 to
 * 5, is used for a column's header and for its body cells, so both hide together. Header sort
 * marks come from TariscopeSortHelper.AddSortMark, using ViewBag.SortColName and ViewBag.SortDir,
 * so these ViewBag entries must be set before rendering.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using Microsoft.AspNetCore.Mvc;
    using Microsoft.AspNetCore.Mvc.Rendering;
    using Microsoft.AspNetCore.Mvc.ViewFeatures;
    using Microsoft.AspNetCore.Razor;
    using Microsoft.AspNetCore.Razor.Runtime.TagHelpers;
    using System;
    using System.Collections.Generic;
    using System.Text.Encodings.Web;
    using System.Threading.Tasks;
    using System.Linq.Expressions;
    using QuataRo.Tariscope.WebAdministration.Resources;
    using QuataRo.Tariscope.WebAdministration.Managers;
    using QuataRo.Tariscope.WebAdministration.Helpers;

    /// <summary>
    /// Each attribute pairs a view path with a SHA-256 hash of that file's content, which the Razor
    /// hosting runtime can use to tell whether the view source has changed.
    /// </summary>
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"cdc082cd3edec0e481d43d70d777406756a135b7f6ff35a1ec984b1e0dd50615", @"/Views/RatePlanes/RatePlansTable.cshtml")]
    [global::Microsoft.AspNetCore.Razor.Hosting.RazorSourceChecksumAttribute(@"Sha256", @"c7a6ccbeebe6ef60ebd454bb901d03d319311ee1776d5830c0194db930dec485", @"/Views/_ViewImports.cshtml")]
    internal sealed class Views_RatePlanes_RatePlansTable : global::Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<QuataRo.Tariscope.WebAdministration.Models.RatePlaneModel>>
    {
        /// <summary>
        /// These properties are marked with RazorInject and filled by view activation before
        /// ExecuteAsync runs. The private setters keep page code from replacing them.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IUrlHelper Url { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IViewComponentHelper Component { get; private set; }
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IJsonHelper Json { get; private set; }
        /// <summary>
        /// This typed helper is the one handed to AddSortMark for every header cell.
        /// </summary>
        [global::Microsoft.AspNetCore.Mvc.Razor.Internal.RazorInjectAttribute]
        public IHtmlHelper<List<QuataRo.Tariscope.WebAdministration.Models.RatePlaneModel>> Html { get; private set; }
        #pragma warning disable 1998
        public override async Task ExecuteAsync()
        {
            // BoolToHidden's result is written inside the opening th tag, so it has to produce
            // attribute text, or nothing, for the markup to stay valid.
            WriteLiteral("\r\n<div class=\"table-responsive\">\r\n    <table id=\"tariscope-rp\" class=\"table tableSM table-bordered table-tariscope\">\r\n        <thead>\r\n            <tr>\r\n                <th data-thname=\"ID\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[0]));
            WriteLiteral(">");
            Write(Resource.ID);
            WriteLiteral(" ");
            // The column key passed here matches the data-thname value. The sort helper compares
            // this key with ViewBag.SortColName to decide which header gets a mark.
            Write(TariscopeSortHelper.AddSortMark(Html, "ID", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Name\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));
            WriteLiteral(">");
            Write(Resource.CustomerServicesTableName);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Name", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Description\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));
            WriteLiteral(">");
            Write(Resource.CustomerServicesTableDescription);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Description", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"ServicesInclude\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));
            WriteLiteral(">");
            Write(Resource.RatePlanesTableServicesIncluded);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "ServicesInclude", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Subscribers\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));
            WriteLiteral(">");
            Write(Resource.RatePlanesTableUsageCount);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Subscribers", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n                <th data-thname=\"Attribute\" ");
            Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));
            WriteLiteral(">");
            Write(Resource.RatePlanesTableServicesAttr);
            WriteLiteral(" ");
            Write(TariscopeSortHelper.AddSortMark(Html, "Attribute", ViewBag.SortColName, ViewBag.SortDir));
            WriteLiteral("</th>\r\n            </tr>\r\n        </thead>\r\n        <tbody>\r\n");
            // Model must be non-null, because a foreach over null throws NullReferenceException.
            // The rows are written in list order, and any sorting is left to whoever built the
            // list.
            foreach (var item in Model)
            {
                WriteLiteral("                <tr>\r\n                    <td ");
                // Index 0 here matches the ID header's index, so a hidden column loses its header
                // and its cells together.
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[0]));
                WriteLiteral(" data-name=\"ID\">");
                // Write HTML-encodes the value through the page's encoder, so text in item fields
                // is shown as text rather than parsed as markup.
                Write(item.ID);
                WriteLiteral("</td>\r\n                    <td ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[1]));
                WriteLiteral(" data-name=\"Name\">");
                Write(item.Name);
                WriteLiteral("</td>\r\n                    <td ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[2]));
                WriteLiteral(" data-name=\"Description\">");
                Write(item.Description);
                WriteLiteral("</td>\r\n                    <td ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[3]));
                WriteLiteral(" data-name=\"ServicesInclude\">");
                Write(item.ServicesInclude);
                WriteLiteral("</td>\r\n                    <td ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[4]));
                WriteLiteral(" data-name=\"Subscribers\">");
                Write(item.Subscribers);
                WriteLiteral("</td>\r\n                    <td ");
                Write(CustomerServicesManager.BoolToHidden(ViewBag.columnArray[5]));
                WriteLiteral(" data-name=\"Attribute\">");
                Write(item.Attribute);
                WriteLiteral("</td>\r\n                </tr>\r\n");
            }
            // The table is always closed, even with no rows. For example, an empty list still
            // yields the header row and an empty tbody before the notice below.
            WriteLiteral("        </tbody>\r\n    </table>\r\n</div>\r\n\r\n");
            // Only an empty list gets the localized Resource.WellEmpty message in a centred well.
            // A list with one or more items shows only the table.
            if (Model.Count == 0)
            {
                WriteLiteral("    <br />\r\n    <div class=\"well well-sm\"><div class=\"text-center\">");
                Write(Resource.WellEmpty);
                WriteLiteral("</div></div>\r\n");
            }
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
